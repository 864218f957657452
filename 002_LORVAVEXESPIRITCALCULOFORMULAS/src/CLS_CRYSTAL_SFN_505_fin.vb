' Computes the settlement-time (finiquito) versions of the payroll concepts and runs them in one
' fixed sequence for a single worker. Each formula works on one shared CLS_COLLECTION_CONCEPTOS
' keyed by concept code. It reads the captured inputs Cap1, Cap2 and Cap3 and the Capturado flag,
' then writes Total, Exento and Gravado back into the same concept objects. Many formulas also add
' their taxable part to the running "PGR1" concept and record exempt amounts in matching "EX…"
' concepts, and later formulas read those sums. ProcesarCalculoFiniquito sets the required order:
' day counters first, then perceptions, then the PERC/EXEN/PGR1 totals, then tax and deductions,
' then provisions and the final totals. Each formula in this class catches its own exceptions and
' shows them in a message box, so the sequence keeps running after a step fails.
Imports LORVAVEX.ESPIRIT
Imports System.Data
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Math
Imports System.Windows.Forms


''' <summary>
''' Adds settlement formulas to the inherited payroll formulas and drives them through
''' ProcesarCalculoFiniquito. The formulas read their inputs from their parameters and from the
''' shared gPARAMS02 settings and gdt tables. None of them reads an instance field. The "…GLOBAL"
''' locals in each method only alias the parameters, so every write through them lands in the
''' caller's concept objects.
''' </summary>
Public Class CLS_CRYSTAL_SFN_505_fin
    Inherits CLS_CRYSTAL_SFN_505

    Dim OPERACION As String

#Region "Cras_2008"


    ''' <summary>
    ''' Splits concepts 10, 11, 17 and 18 into exempt and taxable parts. Concepts 10, 17 and 18
    ''' share one exemption cap, and 17 and 18 only get the part of that cap that earlier concepts
    ''' have not used. Because 17 subtracts EX10 and 18 subtracts EX10 and EX17, the three blocks
    ''' must run in this order.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN( _
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        'EXENTO DOBLE, 

        Try

            Dim mTRABAJADORGLOBAL As CLS_TRABAJADOR
            Dim mPERIODOGLOBAL As CLS_PERIODO
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS

            'HACER DESDE EL FORMS y UTILIZO MANIPULACION DIRECTA(OJO)
            mCONCEPTOSGLOBAL = mCONCEPTOS
            mTRABAJADORGLOBAL = mTRABAJADOR
            mPERIODOGLOBAL = mPERIODO

            ' Zeroing these first means an uncaptured 10 or 11 contributes nothing. It also means
            ' EX10 starts at zero when the blocks for 17 and 18 subtract it from the shared cap.
            mCONCEPTOSGLOBAL("10").Total = 0
            mCONCEPTOSGLOBAL("11").Total = 0
            mCONCEPTOSGLOBAL("EX10").Total = 0

            ' IDENTIFICA SI MIN o MAY  
            Dim MAXIMO As Integer = IIf(mCONCEPTOSGLOBAL("10").Cap1 < 9, 1, 2)  'HRS DOBLES MASM 9 SE PAGAN TRIPLE

            ' Cap1 holds hours paid at double the hourly rate, where the hourly rate is
            ' SueldoDiario / 8. Cap2 holds a fixed amount. With SueldoDiario 400 and Cap1 = 3, the
            ' hourly rate is 50 and the result is 50 * 2 * 3 = 300. When Cap1 and Cap2 are both
            ' nonzero, neither branch matches and Total stays at the zero set above.
            If mCONCEPTOSGLOBAL("10").Capturado = True Then
                If mCONCEPTOSGLOBAL("10").Cap1 <> 0 And mCONCEPTOSGLOBAL("10").Cap2 = 0 Then
                    mCONCEPTOSGLOBAL("10").Total = CDbl(mTRABAJADORGLOBAL.SueldoDiario / 8 * 2 * mCONCEPTOSGLOBAL("10").Cap1)
                End If 

                If mCONCEPTOSGLOBAL("10").Cap1 = 0 And mCONCEPTOSGLOBAL("10").Cap2 <> 0 Then
                    mCONCEPTOSGLOBAL("10").Total = CDbl(mCONCEPTOSGLOBAL("10").Cap2)
                End If

                'SI APLICA EXENTO POE UMA(DOBLE)
                Dim VEXE As Double = IIf(mCONCEPTOSGLOBAL("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mEXENTO As Double = VEXE * 5 * MAXIMO

                ' A worker paid at or below the minimum wage gets the whole amount exempt: Gravado
                ' ends at zero and nothing is added to PGR1.
                If mTRABAJADORGLOBAL.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOSGLOBAL("EX10").Total = mCONCEPTOSGLOBAL("10").Total
                    mCONCEPTOSGLOBAL("10").Exento = mCONCEPTOSGLOBAL("10").Total
                    mCONCEPTOSGLOBAL("10").Gravado = mCONCEPTOSGLOBAL("10").Total - mCONCEPTOSGLOBAL("10").Exento
                Else
                    'INICIO DE EXENTO 
                    If mCONCEPTOSGLOBAL("10").Total / 2 <= mEXENTO Then
                        mCONCEPTOSGLOBAL("EX10").Total = mCONCEPTOSGLOBAL("10").Total / 2
                        mCONCEPTOSGLOBAL("PGR1").Total += mCONCEPTOSGLOBAL("10").Total / 2
                        mCONCEPTOSGLOBAL("10").Exento = mCONCEPTOSGLOBAL("10").Total / 2
                        mCONCEPTOSGLOBAL("10").Gravado = mCONCEPTOSGLOBAL("10").Total - mCONCEPTOSGLOBAL("10").Exento
                    Else
                        ' The half exceeds the cap, so exactly the cap is exempt. With Total 1200
                        ' and a cap of 500, 500 is exempt and 700 is added to PGR1.
                        mCONCEPTOSGLOBAL("EX10").Total = mEXENTO
                        mCONCEPTOSGLOBAL("PGR1").Total += CDbl(mCONCEPTOSGLOBAL("10").Total - mEXENTO)
                        mCONCEPTOSGLOBAL("10").Exento = mEXENTO
                        mCONCEPTOSGLOBAL("10").Gravado = mCONCEPTOSGLOBAL("10").Total - mCONCEPTOSGLOBAL("10").Exento
                    End If
                End If
            End If

            ' Triple-time hours have no exemption: Cap1 hours * (SueldoDiario / 8) * 3 is fully
            ' taxable. With SueldoDiario 400 and Cap1 = 2, the result is 300, all of it added to
            ' PGR1. Cap2 is ignored for this concept.
            If mCONCEPTOSGLOBAL("11").Capturado = True Then
                mCONCEPTOSGLOBAL("11").Total = CDbl(mTRABAJADORGLOBAL.SueldoDiario / 8 * 3 * mCONCEPTOSGLOBAL("11").Cap1)
                mCONCEPTOSGLOBAL("PGR1").Total += CDbl(mCONCEPTOSGLOBAL("11").Total)
                mCONCEPTOSGLOBAL("11").Exento = 0
                mCONCEPTOSGLOBAL("11").Gravado = mCONCEPTOSGLOBAL("11").Total - mCONCEPTOSGLOBAL("11").Exento
            End If

            '17
            If mCONCEPTOSGLOBAL("17").Capturado = True Then
                ' Unlike concept 10, Cap1 here multiplies the full daily wage with no division by
                ' 8. With SueldoDiario 400 and Cap1 = 1, the result is 800.
                If mCONCEPTOSGLOBAL("17").Cap1 <> 0 And mCONCEPTOSGLOBAL("17").Cap2 = 0 Then
                    mCONCEPTOSGLOBAL("17").Total = CDbl(mTRABAJADORGLOBAL.SueldoDiario * 2 * mCONCEPTOSGLOBAL("17").Cap1)
                End If

                If mCONCEPTOSGLOBAL("17").Cap1 = 0 And mCONCEPTOSGLOBAL("17").Cap2 <> 0 Then
                    mCONCEPTOSGLOBAL("17").Total = CDbl(mCONCEPTOSGLOBAL("17").Cap2)
                End If

                'SI APLICA EXENTO POE UMA(DOBLE)
                Dim VEXE As Double = IIf(mCONCEPTOSGLOBAL("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mEXENTO As Double = VEXE * 5 * MAXIMO

                ' Same minimum-wage rule as concept 10: the whole amount is exempt and nothing
                ' goes to PGR1.
                If mTRABAJADORGLOBAL.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOSGLOBAL("EX17").Total = mCONCEPTOSGLOBAL("17").Total
                    mCONCEPTOSGLOBAL("17").Exento = mCONCEPTOSGLOBAL("17").Total
                    mCONCEPTOSGLOBAL("17").Gravado = mCONCEPTOSGLOBAL("17").Total - mCONCEPTOSGLOBAL("17").Exento
                Else
                    'INICIO DE EXENTO 
                    If mCONCEPTOSGLOBAL("17").Total / 2 + mCONCEPTOSGLOBAL("EX10").Total <= mEXENTO Then
                        mCONCEPTOSGLOBAL("EX17").Total = mCONCEPTOSGLOBAL("17").Total / 2
                        mCONCEPTOSGLOBAL("PGR1").Total += CDbl(mCONCEPTOSGLOBAL("17").Total / 2)
                        mCONCEPTOSGLOBAL("17").Exento = mCONCEPTOSGLOBAL("17").Total / 2
                        mCONCEPTOSGLOBAL("17").Gravado = mCONCEPTOSGLOBAL("17").Total - mCONCEPTOSGLOBAL("17").Exento
                    Else
                        ' Only the part of the cap that 10 left unused is exempt. When EX10
                        ' already equals the cap, 17 is entirely taxable.
                        mCONCEPTOSGLOBAL("EX17").Total = mEXENTO - mCONCEPTOSGLOBAL("EX10").Total
                        mCONCEPTOSGLOBAL("PGR1").Total += CDbl(mCONCEPTOSGLOBAL("17").Total - mCONCEPTOSGLOBAL("EX17").Total)
                        mCONCEPTOSGLOBAL("17").Exento = mEXENTO - mCONCEPTOSGLOBAL("EX10").Total
                        mCONCEPTOSGLOBAL("17").Gravado = mCONCEPTOSGLOBAL("17").Total - mCONCEPTOSGLOBAL("17").Exento
                    End If
                End If
            End If

            '' 18
            If mCONCEPTOSGLOBAL("18").Capturado = True Then
                If mCONCEPTOSGLOBAL("18").Cap1 <> 0 And mCONCEPTOSGLOBAL("18").Cap2 = 0 Then
                    mCONCEPTOSGLOBAL("18").Total = CDbl(mTRABAJADORGLOBAL.SueldoDiario * 2 * mCONCEPTOSGLOBAL("18").Cap1)
                End If

                If mCONCEPTOSGLOBAL("18").Cap1 = 0 And mCONCEPTOSGLOBAL("18").Cap2 <> 0 Then
                    mCONCEPTOSGLOBAL("18").Total = CDbl(mCONCEPTOSGLOBAL("18").Cap2)
                End If

                'SI APLICA EXENTO POE UMA(DOBLE)
                Dim VEXE As Double = IIf(mCONCEPTOSGLOBAL("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mEXENTO As Double = VEXE * 5 * MAXIMO

                If mTRABAJADORGLOBAL.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOSGLOBAL("EX18").Total = mCONCEPTOSGLOBAL("18").Total
                    mCONCEPTOSGLOBAL("18").Exento = mCONCEPTOSGLOBAL("18").Total
                    mCONCEPTOSGLOBAL("18").Gravado = mCONCEPTOSGLOBAL("18").Total - mCONCEPTOSGLOBAL("18").Exento
                Else
                    ' INICIO DE EXENTO 
                    If mCONCEPTOSGLOBAL("18").Total / 2 + mCONCEPTOSGLOBAL("EX10").Total + mCONCEPTOSGLOBAL("EX17").Total <= mEXENTO Then
                        mCONCEPTOSGLOBAL("EX18").Total = mCONCEPTOSGLOBAL("18").Total / 2
                        mCONCEPTOSGLOBAL("PGR1").Total += CDbl(mCONCEPTOSGLOBAL("18").Total / 2)
                        mCONCEPTOSGLOBAL("18").Exento = mCONCEPTOSGLOBAL("18").Total / 2
                        mCONCEPTOSGLOBAL("18").Gravado = mCONCEPTOSGLOBAL("18").Total - mCONCEPTOSGLOBAL("18").Exento
                    Else
                        mCONCEPTOSGLOBAL("EX18").Total = mEXENTO - mCONCEPTOSGLOBAL("EX10").Total - mCONCEPTOSGLOBAL("EX17").Total
                        mCONCEPTOSGLOBAL("PGR1").Total += CDbl(mCONCEPTOSGLOBAL("18").Total - mCONCEPTOSGLOBAL("EX18").Total)
                        mCONCEPTOSGLOBAL("18").Exento = mEXENTO - mCONCEPTOSGLOBAL("EX10").Total - mCONCEPTOSGLOBAL("EX17").Total
                        mCONCEPTOSGLOBAL("18").Gravado = mCONCEPTOSGLOBAL("18").Total - mCONCEPTOSGLOBAL("18").Exento
                    End If
                End If
            End If

        Catch ex As Exception

            ' The exception is shown and swallowed, so concepts updated before the failure keep
            ' their partial values.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Computes the Sunday premium (19) as days * SueldoDiario * the PrimaDominical rate. Each day
    ''' is exempt up to one daily UMA or minimum wage, and the excess goes to PGR1. Cap2 is used as
    ''' is. Cap1 is first checked against the lists of worker types, departments and positions that
    ''' are excluded from the premium, and against a Sunday rest day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_( _
                                           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
            Dim mPERIODOGLOBAL As CLS_PERIODO
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS

            mTRABAJADORGLOBAL = mTRABAJADOR
            mPERIODOGLOBAL = mPERIODO
            mCONCEPTOSGLOBAL = mCONCEPTOS

            ' Cap2 takes precedence over Cap1. If only Capturado is set and both inputs are zero,
            ' neither inner branch runs and 19 is left unchanged.
            If mCONCEPTOSGLOBAL("19").Cap1 <> 0 Or mCONCEPTOSGLOBAL("19").Cap2 <> 0 Or mCONCEPTOSGLOBAL("19").Capturado = True Then
                If mCONCEPTOSGLOBAL("19").Cap2 <> 0 Then
                    ' Example: Cap2 = 2 Sundays, SueldoDiario 500, PrimaDominical 0.25. The result
                    ' is 2 * 500 * 0.25 = 250.
                    mCONCEPTOSGLOBAL("19").Total = mCONCEPTOSGLOBAL("19").Cap2 * mTRABAJADORGLOBAL.SueldoDiario * gPARAMS02.PrimaDominical


                    'EXENTO
                    Dim mSalarioMin As Double = IIf(mCONCEPTOSGLOBAL("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' The cap is one exemption base per Sunday. With a base of 200 and 2 Sundays,
                    ' the cap is 400. A Total of 1000 gives 400 exempt and 600 added to PGR1.
                    If mCONCEPTOSGLOBAL("19").Total > mSalarioMin * mCONCEPTOSGLOBAL("19").Cap2 Then
                        mCONCEPTOSGLOBAL("EX19").Total = CDbl(mSalarioMin * mCONCEPTOSGLOBAL("19").Cap2)
                        mCONCEPTOSGLOBAL("PGR1").Total += CDbl(mCONCEPTOSGLOBAL("19").Total - mSalarioMin * mCONCEPTOSGLOBAL("19").Cap2)
                        mCONCEPTOSGLOBAL("19").Exento = mSalarioMin * mCONCEPTOSGLOBAL("19").Cap2
                        mCONCEPTOSGLOBAL("19").Gravado = mCONCEPTOSGLOBAL("19").Total - mCONCEPTOSGLOBAL("19").Exento
                    Else
                        ' A Total at or below the cap, including exactly equal, is fully exempt
                        ' and adds nothing to PGR1.
                        mCONCEPTOSGLOBAL("EX19").Total = mCONCEPTOSGLOBAL("19").Total
                        mCONCEPTOSGLOBAL("19").Exento = mCONCEPTOSGLOBAL("19").Total
                        mCONCEPTOSGLOBAL("19").Gravado = mCONCEPTOSGLOBAL("19").Total - mCONCEPTOSGLOBAL("19").Exento
                    End If

                ElseIf mCONCEPTOSGLOBAL("19").Cap1 <> 0 Then

                    ' InStr returns the position of the key inside the parameter list, and any
                    ' non-zero position counts as True. Only a whole key of the comma-separated
                    ' list matches, and a blank key matches none.
                    If mTRABAJADORGLOBAL.TipoTrabajador.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADORGLOBAL.TipoTrabajador.Trim() & ",") Then
                        ' Clearing Capturado and leaving the function means no Total or EX19 is
                        ' written for an excluded worker, and the later checks are skipped.
                        mCONCEPTOSGLOBAL("19").Capturado = False
                        Exit Function
                    End If

                    If mTRABAJADORGLOBAL.ClaveDepartamento.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADORGLOBAL.ClaveDepartamento.Trim() & ",") Then
                        mCONCEPTOSGLOBAL("19").Capturado = False
                        Exit Function
                    End If

                    If mTRABAJADORGLOBAL.ClavePuesto.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADORGLOBAL.ClavePuesto.Trim() & ",") Then
                        mCONCEPTOSGLOBAL("19").Capturado = False
                        Exit Function
                    End If

                    ' Both rest days are compared after trimming, against the exact uppercase text
                    ' "DOMINGO". A worker who rests on Sunday receives no premium through Cap1.
                    If mTRABAJADORGLOBAL.Descanso1.Trim() = "DOMINGO" Or mTRABAJADORGLOBAL.Descanso2.Trim() = "DOMINGO" Then
                        mCONCEPTOSGLOBAL("19").Capturado = False
                        Exit Function
                    End If

                    ' Same formula and per-Sunday exemption as the Cap2 branch, using Cap1 as the
                    ' number of Sundays.
                    mCONCEPTOSGLOBAL("19").Total = mCONCEPTOSGLOBAL("19").Cap1 * mTRABAJADORGLOBAL.SueldoDiario * gPARAMS02.PrimaDominical


                    'EXENTO
                    Dim mSalarioMin As Double = IIf(mCONCEPTOSGLOBAL("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If mCONCEPTOSGLOBAL("19").Total > mSalarioMin * mCONCEPTOSGLOBAL("19").Cap1 Then
                        mCONCEPTOSGLOBAL("EX19").Total = CDbl(mSalarioMin * mCONCEPTOSGLOBAL("19").Cap1)
                        mCONCEPTOSGLOBAL("PGR1").Total += CDbl(mCONCEPTOSGLOBAL("19").Total - mSalarioMin * mCONCEPTOSGLOBAL("19").Cap1)
                        mCONCEPTOSGLOBAL("19").Exento = mSalarioMin * mCONCEPTOSGLOBAL("19").Cap1
                        mCONCEPTOSGLOBAL("19").Gravado = mCONCEPTOSGLOBAL("19").Total - mCONCEPTOSGLOBAL("19").Exento
                    Else
                        mCONCEPTOSGLOBAL("EX19").Total = mCONCEPTOSGLOBAL("19").Total
                        mCONCEPTOSGLOBAL("19").Exento = mCONCEPTOSGLOBAL("19").Total
                        mCONCEPTOSGLOBAL("19").Gravado = mCONCEPTOSGLOBAL("19").Total - mCONCEPTOSGLOBAL("19").Exento
                    End If

                End If
            End If
        Catch ex As Exception
            ' The error is reported and 19 keeps whatever values were written before the failure.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes proportional vacation pay (20A) in one of three ways: from captured input, by
    ''' accrual since the last work anniversary, or, for settlement key "F09", from a days-by-years
    ''' factor table. It then publishes the day count in DVAC. When 21 is still free, it also seeds
    ''' concept 21 with the same days, so that p_21_PRIMA_VACACIONAL_FIN_ later takes its captured
    ''' path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
        Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
        mTRABAJADORGLOBAL = mTRABAJADOR
        mCONCEPTOSGLOBAL = mCONCEPTOS
        Try

            ' Captured input: Cap1 is a number of days paid at SueldoDiario, otherwise Cap2 is the
            ' amount. Either way the pay is fully taxable and added to PGR1.
            If mCONCEPTOSGLOBAL("20A").Capturado = True Then
                If mCONCEPTOSGLOBAL("20A").Cap1 <> 0 Then
                    mCONCEPTOSGLOBAL("20A").Total = mCONCEPTOSGLOBAL("20A").Cap1 * mTRABAJADORGLOBAL.SueldoDiario
                Else
                    mCONCEPTOSGLOBAL("20A").Total = mCONCEPTOSGLOBAL("20A").Cap2
                End If
                mCONCEPTOSGLOBAL("PGR1").Total += CDbl(mCONCEPTOSGLOBAL("20A").Total)
                mCONCEPTOSGLOBAL("20A").Exento = 0
                mCONCEPTOSGLOBAL("20A").Gravado = mCONCEPTOSGLOBAL("20A").Total - mCONCEPTOSGLOBAL("20A").Exento
            ElseIf mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                mCONCEPTOS("21").Cap1 = 0
                mCONCEPTOS("21").Capturado = False
                Dim mAumentoPrestacionAntiguedad As Double
                Dim mDiasVacacionVp As Double

                Dim mFechaInicioProporcion As Date
                Dim mDiasProporcionales As Integer
                Dim mDiasProporcion As Double
                Dim mPrimaVacacion As Double
                Dim mNuevaPrima As Double

                mAumentoPrestacionAntiguedad = 0

                ' preguntar si currVacacional de fecha fin recalculado es menor de alguna fecha
                ' recalcula currvacacional como el menor d elas DOS fechas
                mFechaInicioProporcion = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                If mFINIQUITO.FechaBaja < mFechaInicioProporcion Then
                    mFechaInicioProporcion = DateAdd(DateInterval.Year, -1, mFechaInicioProporcion)
                End If

                ' The +1 counts both ends, so a window that starts and ends on the same day counts
                ' as 1.
                mDiasProporcionales = DateDiff(DateInterval.Day, mFechaInicioProporcion, mFINIQUITO.FechaBaja) + 1

                ' Daily accrual is the yearly entitlement divided by 365.
                ' mAumentoPrestacionAntiguedad is fixed at zero above, so the days come only from
                ' this proportion.
                mDiasProporcion = mTRABAJADORGLOBAL.PrestacionVacaciones / 365

                mDiasVacacionVp = mAumentoPrestacionAntiguedad
                ' Example: an entitlement of 12 days and a window of 121 days gives 12 / 365 * 121
                ' ≈ 3.978 days. At SueldoDiario 300 that is about 1193.42.
                mDiasVacacionVp += mDiasProporcion * mDiasProporcionales

              
                mPrimaVacacion = mDiasVacacionVp * mTRABAJADORGLOBAL.SueldoDiario
                mNuevaPrima = (mPrimaVacacion + mCONCEPTOSGLOBAL("20A").Total) * (mTRABAJADORGLOBAL.PrestacionPrimaVacacional / 100)

                ' Cap1 keeps the fractional day count. The DVAC and 21 steps below copy this
                ' value.
                mCONCEPTOSGLOBAL("20A").Cap1 = mDiasVacacionVp
                mCONCEPTOSGLOBAL("20A").Total = mPrimaVacacion

                ' The accrued vacation pay is fully taxable and added to PGR1.
                mCONCEPTOSGLOBAL("PGR1").Total += mPrimaVacacion
                mCONCEPTOSGLOBAL("20A").Exento = 0
                mCONCEPTOSGLOBAL("20A").Gravado = mCONCEPTOSGLOBAL("20A").Total - mCONCEPTOSGLOBAL("20A").Exento

            ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then

                mCONCEPTOS("21").Cap1 = 0
                mCONCEPTOS("21").Capturado = False
                Dim datosAnios As Integer

                ' Years of service are the inclusive day count divided by 365. CInt rounds to the
                ' nearest whole number, so 548 days (1.501) gives 2 years and 547 days (1.499)
                ' gives 1. The Decimal.Truncate that follows works on a value that is already
                ' whole.
                datosAnios = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                datosAnios = CInt(datosAnios / 365)


                datosAnios = Convert.ToInt32(Decimal.Truncate(datosAnios))
                ' Less than half a year rounds to 0, which is raised to 1 so the factor lookup
                ' always asks for at least the first year.
                datosAnios = IIf(datosAnios <= 0, 1, datosAnios)

                Dim vacasDias As Double = 0

                ' Only the first returned row is read. A table with no rows makes Rows(0) throw,
                ' and the catch below reports it. A DBNull factor counts as 0 days.
                Dim dtVac As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", datosAnios)

                If dtVac IsNot Nothing Then
                    Dim dtFac As DataRow = dtVac.Rows(0)
                    vacasDias = IIf(Not IsDBNull(dtFac("VACACIONES_DIF")), dtFac("VACACIONES_DIF"), 0)
                End If

                mCONCEPTOSGLOBAL("20A").Cap1 = vacasDias
                mCONCEPTOSGLOBAL("20A").Total = vacasDias * mTRABAJADORGLOBAL.SueldoDiario
                mCONCEPTOSGLOBAL("20A").Exento = 0
                mCONCEPTOSGLOBAL("20A").Gravado = mCONCEPTOSGLOBAL("20A").Total - mCONCEPTOSGLOBAL("20A").Exento

            End If


            ' DVAC gets the vacation days from whichever branch ran. p_45A_ComplementoVales_FIN_
            ' later adds DVAC into its day count.
            mCONCEPTOS("DVAC").Total = mCONCEPTOSGLOBAL("20A").Cap1


            ' Concept 21 is seeded only when it has no Cap3, is not captured and has no Cap1. The
            ' seeded days and the Capturado flag send p_21_PRIMA_VACACIONAL_FIN_ down its captured
            ' path with these days.
            If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                    mCONCEPTOS("21").Cap1 = mCONCEPTOSGLOBAL("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            ' A failure here can leave 21 cleared but not reseeded, depending on where the
            ' exception occurred.
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation balance still owed (20B) as whole days * SueldoDiario. The balance comes
    ''' from captured Cap1, or, when the settlement says PagaVac = "SI", from the worker's row in
    ''' gdtVACACIONESSALDOS. The whole amount is taxable.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
            Dim mPERIODOGLOBAL As CLS_PERIODO
            Dim mFINIQUITOGLOBAL As CLS_FINIQUITO

            mCONCEPTOSGLOBAL = mCONCEPTOS
            mTRABAJADORGLOBAL = mTRABAJADOR
            mPERIODOGLOBAL = mPERIODO
            mFINIQUITOGLOBAL = mFINIQUITO

            Dim VacacionSaldo As Integer = 0
            Dim mPrestacion As Integer = 0
            Dim mVacacionDuracion As Integer = 0


            ' Captured input wins. CInt rounds Cap1 to whole days, so 2.5 becomes 2 and 3.5
            ' becomes 4 (banker's rounding).
            If mCONCEPTOSGLOBAL("20B").Capturado Then
                VacacionSaldo = CInt(mCONCEPTOSGLOBAL("20B").Cap1)
            Else
                ' Without captured input and without PagaVac = "SI", the balance stays 0, so 20B
                ' ends with Total 0.
                If mFINIQUITOGLOBAL.PagaVac = "SI" Then

                    ' Doubling apostrophes keeps a key that contains a quote a valid string
                    ' literal inside the DataTable.Select filter. Only the first matching row is
                    ' used.
                    Dim dw() As DataRow = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITOGLOBAL.ClaveTrabajador, "'", "''") & "'")
                    If dw.Length > 0 Then
                        ' CInt on these fields throws on DBNull, which the catch reports before
                        ' any Cap is written.
                        VacacionSaldo = CInt(dw(0)("SALDO"))
                        mPrestacion = CInt(dw(0)("PRESTACION"))
                        mVacacionDuracion = CInt(dw(0)("DURACION"))
                        mCONCEPTOSGLOBAL("20B").Cap1 = VacacionSaldo
                        mCONCEPTOSGLOBAL("20B").Cap2 = mPrestacion
                        mCONCEPTOSGLOBAL("20B").Cap3 = mVacacionDuracion
                    End If

                End If
            End If

            ' These writes run on every path. On the captured path they overwrite Cap2 and Cap3
            ' with zero, because only Cap1 was read into the locals there.
            mCONCEPTOSGLOBAL("20B").Cap1 = VacacionSaldo
            mCONCEPTOSGLOBAL("20B").Cap2 = mPrestacion
            mCONCEPTOSGLOBAL("20B").Cap3 = mVacacionDuracion
            ' Example: a balance of 6 days at SueldoDiario 350 gives 2100, all of it Gravado.
            mCONCEPTOSGLOBAL("20B").Total = VacacionSaldo * mTRABAJADORGLOBAL.SueldoDiario
            mCONCEPTOSGLOBAL("20B").Exento = 0
            mCONCEPTOSGLOBAL("20B").Gravado = mCONCEPTOSGLOBAL("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
       
    End Function

    ''' <summary>
    ''' Chooses between the captured and the proportional vacation-premium routine for concept 21.
    ''' p_20A_VacacionesProporcion normally runs first and seeds 21 with vacation days, which steers
    ''' this method to the captured routine.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_( _
                                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
            Dim mPERIODOGLOBAL As CLS_PERIODO
            Dim mCONCEPTOSAnualesGLOBAL As CLS_COLLECTION_CONCEPTOS

            'HACER DESDE EL FORMS y UTILIZO MANIPULACION DIRECTA(OJO)
            mCONCEPTOSGLOBAL = mCONCEPTOS
            mTRABAJADORGLOBAL = mTRABAJADOR
            mPERIODOGLOBAL = mPERIODO
            mCONCEPTOSAnualesGLOBAL = mCONCEPTOSANUALES

            ' A nonzero Cap3 also selects the captured routine even when Capturado is off. This
            ' matches p_20A_VacacionesProporcion, which leaves 21 alone when Cap3 is set.
            If mCONCEPTOSGLOBAL("21").Capturado = True Or mCONCEPTOSGLOBAL("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADORGLOBAL, mPERIODOGLOBAL, mCONCEPTOsGLOBAL, mCONCEPTOsAnualesGLOBAL)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORGLOBAL, mPERIODOGLOBAL, mCONCEPTOsGLOBAL, mCONCEPTOsAnualesGLOBAL)
            End If

        Catch ex As Exception

            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes the year-end bonus (30). Captured input is used as an amount. Otherwise the bonus
    ''' accrues daily from the start of the leaving year, or from the hire date if later, minus
    ''' absence days; for settlement key "F09" it comes from a factor table instead. Finally it
    ''' splits the bonus into an exempt part, capped at 30 daily bases less what was already
    ''' exempted this year, and a taxable part.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)


        Try
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADORGLOBAL As CLS_TRABAJADOR
            Dim mPERIODOGLOBAL As CLS_PERIODO

            mCONCEPTOSGLOBAL = mCONCEPTOS
            mTRABAJADORGLOBAL = mTRABAJADOR
            mPERIODOGLOBAL = mPERIODO

            If mCONCEPTOSGLOBAL("30").Capturado = True Then
                ' Here Cap1 is an amount, not a number of days as in other concepts. Cap2 is used
                ' only when Cap1 is zero.
                If mCONCEPTOSGLOBAL("30").Cap1 <> 0 Then
                    mCONCEPTOSGLOBAL("30").Total = mCONCEPTOSGLOBAL("30").Cap1
                ElseIf mCONCEPTOsGLOBAL("30").Cap2 <> 0 Then
                    mCONCEPTOsGLOBAL("30").Total = mCONCEPTOsGLOBAL("30").Cap2
                Else
                    mCONCEPTOsGLOBAL("30").Total = 0
                End If

            Else
                If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then


                    Dim mFechaInicioProporcion As Date

                    ' The period starts on 1 January of the year of the leaving date, or on the
                    ' hire date when that is later.
                    mFechaInicioProporcion = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                    ' Comparing with >= means a hire on 1 January itself also replaces the start
                    ' date, which gives the same result.
                    If mFINIQUITO.FechaIngreso >= mFechaInicioProporcion Then
                        mFechaInicioProporcion = mFINIQUITO.FechaIngreso
                    End If

                    Dim mDiasFalta As Integer = 0
                    Dim mDiasProporcionales As Integer
                    Dim mDiasProporcion As Double
                    Dim mDiasAguinaldo As Double
                    Dim mAguinaldo As Double

                    ' Only absence rows of types F, P, X and S inside the accrual window reduce
                    ' the days. Each matching row counts as one day.
                    Dim mTablaAusentismos As DataTable = mTRABAJADORGLOBAL.GetAusentismos()
                    Dim mFiltro As String
                    Dim mRows As DataRow()
                    If mTablaAusentismos IsNot Nothing Then
                        ' DataTable.Select expects date literals between # signs in month/day/year
                        ' order, hence the MM/dd/yyyy format.
                        mFiltro = "(" & "fecha_ausentismo" _
                                    & ">=#" & Format(mFechaInicioProporcion, "MM/dd/yyyy") _
                                    & "#) AND (" & "fecha_ausentismo" _
                                    & "<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") _
                                    & "#) AND (" & "tipo_ausentismo" _
                                    & " IN ('F','P','X','S'))"

                        mRows = mTablaAusentismos.Select(mFiltro)
                        mDiasFalta = mRows.Length
                    End If

                    ' Example: a window of 181 inclusive days with 3 absences gives 178 days. An
                    ' entitlement of 15 days yields 15 / 365 * 178 ≈ 7.315 days, which at
                    ' SueldoDiario 300 is about 2194.52.
                    mDiasProporcionales = DateDiff(DateInterval.Day, mFechaInicioProporcion, mFINIQUITO.FechaBaja) + 1
                    mDiasProporcionales -= mDiasFalta
                    mDiasProporcion = mTRABAJADORGLOBAL.PrestacionAguinaldo / 365

                    mDiasAguinaldo = mDiasProporcion * mDiasProporcionales
                    mAguinaldo = mDiasAguinaldo * mTRABAJADORGLOBAL.SueldoDiario

                    ' Cap1 keeps the fractional day count used for the Total.
                    mCONCEPTOSGLOBAL("30").Cap1 = mDiasProporcion * mDiasProporcionales
                    mCONCEPTOSGLOBAL("30").Total = mAguinaldo
                ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then

                    Dim datosAnios2 As Integer
                    ' The same inclusive-day, round-to-nearest, minimum-one year count as in
                    ' p_20A_VacacionesProporcion.
                    datosAnios2 = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1


                    datosAnios2 = CInt(datosAnios2 / 365)

                    datosAnios2 = Convert.ToInt32(Decimal.Truncate(datosAnios2))
                    datosAnios2 = IIf(datosAnios2 <= 0, 1, datosAnios2)

                    Dim vacasDias As Integer = 0

                    Dim dtVac As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", datosAnios2)

                    If dtVac IsNot Nothing Then
                        Dim dtFac As DataRow = dtVac.Rows(0)
                        ' vacasDias is an Integer, so a fractional AGUINALDO_DIF factor is rounded
                        ' to whole days when assigned.
                        vacasDias = IIf(Not IsDBNull(dtFac("AGUINALDO_DIF")), dtFac("AGUINALDO_DIF"), 0)

                    End If

                    mCONCEPTOsGLOBAL("30").Cap1 = vacasDias
                    mCONCEPTOsGLOBAL("30").Total = vacasDias * mTRABAJADORGLOBAL.SueldoDiario

                End If

            End If

            'EXENTO
            Dim mSalarioMin As Double
            ' The yearly cap is 30 daily bases. With a daily UMA of 100, the cap is 3000.
            mSalarioMin = IIf(mCONCEPTOSGLOBAL("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            'LOS EXENTOS YA APLICADOS EN ANUALES
            mSalarioMin = mSalarioMin - mANUALES("EX30").AcumuladoAnual
            mSalarioMin = IIf(mSalarioMin < 0, 0, mSalarioMin)

            ' Example: a Total of 2194.52 against a remaining 1800 gives Exento 1800 and Gravado
            ' 394.52. With no cap left, the whole bonus is taxable.
            If mCONCEPTOSGLOBAL("30").Total > mSalarioMin And mSalarioMin > 0 Then
                mCONCEPTOSGLOBAL("EX30").Total = mSalarioMin
                mCONCEPTOSGLOBAL("30").Exento = mSalarioMin
                mCONCEPTOSGLOBAL("30").Gravado = mCONCEPTOSGLOBAL("30").Total - mCONCEPTOSGLOBAL("30").Exento
            ElseIf mCONCEPTOSGLOBAL("30").Total < mSalarioMin And mSalarioMin > 0 Then
                mCONCEPTOSGLOBAL("EX30").Total = mCONCEPTOSGLOBAL("30").Total
                mCONCEPTOSGLOBAL("30").Exento = mCONCEPTOSGLOBAL("30").Total
                mCONCEPTOSGLOBAL("30").Gravado = mCONCEPTOSGLOBAL("30").Total - mCONCEPTOSGLOBAL("30").Exento
            ElseIf mSalarioMin = 0 Then
                mCONCEPTOSGLOBAL("EX30").Total = 0
                mCONCEPTOSGLOBAL("30").Exento = 0
                mCONCEPTOSGLOBAL("30").Gravado = mCONCEPTOSGLOBAL("30").Total - mCONCEPTOSGLOBAL("30").Exento
            End If

        Catch ex As Exception

            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets the indemnity (32) Total and Cap1 days, without an exempt split. The split is made
    ''' later by c_EXENTOS_INDEMNIZACION_. For settlement key "F05", Cap3 acts as the daily rate in
    ''' place of SueldoDiario. For other keys, captured Cap1 days, Cap2 or Cap3 can set the Total
    ''' directly.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mCONCEPTOSGLOBAL As CLS_CONCEPTO

            ' The concept object itself is held, so every write below changes the collection's
            ' entry for 32.
            mCONCEPTOSGLOBAL = mCONCEPTOS("32")

            ' A captured 32 is read directly only when the key is not "F05". Under "F05", even a
            ' captured 32 is recomputed from the settlement fields below.
            If mCONCEPTOSGLOBAL.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mCONCEPTOSGLOBAL.Cap1 <> 0 Then
                    mCONCEPTOSGLOBAL.Total = mCONCEPTOSGLOBAL.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOSGLOBAL.Cap2 <> 0 Then
                    mCONCEPTOSGLOBAL.Total = mCONCEPTOSGLOBAL.Cap2
                ElseIf mCONCEPTOSGLOBAL.Cap3 <> 0 Then
                    mCONCEPTOSGLOBAL.Total = mCONCEPTOSGLOBAL.Cap3
                Else
                    mCONCEPTOSGLOBAL.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' The first nonzero settlement field wins, in this order: AntiguedadMonto,
                    ' IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. Example:
                    ' AntiguedadMonto 12000 at SueldoDiario 400 gives Cap1 = 30 days. If all four
                    ' fields are zero, 32 is left unchanged.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCONCEPTOSGLOBAL.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mCONCEPTOSGLOBAL.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months are turned into 30-day blocks. Three months at 400 gives 90 days
                        ' and 36000.
                        mCONCEPTOSGLOBAL.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCONCEPTOSGLOBAL.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                        mCONCEPTOSGLOBAL.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTOSGLOBAL.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                        mCONCEPTOSGLOBAL.Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTOSGLOBAL.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                    End If

                Else

                    ' The same priority order, but Cap3 provides the daily rate. An
                    ' AntiguedadMonto of 12000 with Cap3 = 300 gives Cap1 = 40 days.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCONCEPTOSGLOBAL.Cap1 = mFINIQUITO.AntiguedadMonto / mCONCEPTOSGLOBAL.Cap3
                        mCONCEPTOSGLOBAL.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCONCEPTOSGLOBAL.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCONCEPTOSGLOBAL.Total = mFINIQUITO.IndemnizacionMeses * 30 * mCONCEPTOsGLOBAL.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                        mCONCEPTOSGLOBAL.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTOSGLOBAL.Total = mFINIQUITO.IndeminizacionDias * mCONCEPTOsGLOBAL.Cap3

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                        mCONCEPTOSGLOBAL.Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTOsGLOBAL.Total = mFINIQUITO.AntiguedadDias * mCONCEPTOsGLOBAL.Cap3

                    End If
                End If

            End If

        Catch ex As Exception

            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 32A from a years-of-service figure. The figure is captured Cap1, or
    ''' AntiguedadDias / 365 rounded up when the fraction is 0.49 or more. It is applied only for
    ''' settlement key "F03" or when the worker's Antiguedad is 15 or more. The whole result is
    ''' taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_( _
                                                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSGLOBAL = mCONCEPTOS

            Dim DiasSueldo As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim mAutiguedadDias As Double
            ' Captured input gives the years in Cap1 and the amount in Cap2. The checks below can
            ' still replace both.
            If mCONCEPTOSGLOBAL("32A").Capturado Then
                mAutiguedadDias = mCONCEPTOSGLOBAL("32A").Cap1
                mCONCEPTOSGLOBAL("32A").Total = mCONCEPTOsGLOBAL("32A").Cap2
            Else
                mAutiguedadDias = mFINIQUITO.AntiguedadDias
                mAutiguedadDias = mAutiguedadDias / 365

                ' Example: 2010 days / 365 ≈ 5.507, and a fraction of 0.507 rounds up to 6. 2000
                ' days ≈ 5.479 has a fraction under 0.49, so the value stays fractional rather
                ' than being truncated.
                If (mAutiguedadDias - Convert.ToDouble(Decimal.Truncate(mAutiguedadDias))) >= 0.49 Then
                    mAutiguedadDias = Convert.ToDouble(Decimal.Add(Decimal.Truncate(mAutiguedadDias), Decimal.One))
                Else
                    mAutiguedadDias = mFINIQUITO.AntiguedadDias / 365
                End If

            End If

            ' These checks also run on the captured path. When "F03" or Antiguedad >= 15 holds,
            ' they replace the captured Cap1 and Total. The two blocks assign the same values, so
            ' both holding gives the same result as one.
            If mAutiguedadDias > 0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    'SupervivenciaDerechoIndemnizacion
                    mCONCEPTOSGLOBAL("32A").Cap1 = mAutiguedadDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOSGLOBAL("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOSGLOBAL("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    'IndemnizacionFinSinPrimaAntiguedad
                    mCONCEPTOSGLOBAL("32A").Cap1 = mAutiguedadDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOsGLOBAL("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOsGLOBAL("32A").Cap1

                End If
            End If

            mCONCEPTOsGLOBAL("32A").Exento = 0
            mCONCEPTOsGLOBAL("32A").Gravado = mCONCEPTOsGLOBAL("32A").Total - mCONCEPTOsGLOBAL("32A").Exento

        Catch ex As Exception

            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Concept 32B takes captured Cap1 as its amount. When it is not captured, its Total is left as
    ''' it was, and Exento and Gravado are never set here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_( _
                                                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSGLOBAL = mCONCEPTOS

            If mCONCEPTOsGLOBAL("32B").Capturado Then
                mCONCEPTOsGLOBAL("32B").Total = mCONCEPTOsGLOBAL("32B").Cap1
            End If

        Catch ex As Exception

            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes the seniority premium (33) with the daily wage capped at twice the daily UMA or
    ''' minimum wage. A captured Cap1 is a number of days, and a captured Cap2 is an amount.
    ''' Otherwise, for settlement key "F03" or for a worker with Antiguedad 15 or more, the Total is
    ''' the capped wage * PrimaAntiguedad days * years, with the years rounded up from a fraction of
    ''' 0.49.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_( _
                                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            ' AplicaUma = "SI" selects the UMA. For example, a base of 250 gives a wage cap of
            ' 500.
            Dim DiasSueldo As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim mAutiguedadMeses As Double
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Example: SueldoDiario 650 exceeds the cap of 500, so 12 captured days pay 12
                    ' * 500 = 6000. A wage of 450 would pay 12 * 450.
                    If mTRABAJADOR.SueldoDiario > (DiasSueldo * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (DiasSueldo * 2)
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

                    mAutiguedadMeses = mFINIQUITO.Antiguedad

                    ' mFINIQUITO.Antiguedad is rounded to whole years: 7.5 becomes 8 and 7.3
                    ' becomes 7. The fraction is found by truncating through Decimal.
                    If (mAutiguedadMeses - Convert.ToDouble(Decimal.Truncate(mAutiguedadMeses))) >= 0.49 Then
                        mAutiguedadMeses = Convert.ToDouble(Decimal.Add(Decimal.Truncate(mAutiguedadMeses), Decimal.One))
                    Else
                        mAutiguedadMeses = Convert.ToDouble(Decimal.Truncate(mAutiguedadMeses))
                    End If

                    ' Example: capped wage 500, PrimaAntiguedad 12 days, 8 years gives 48000. Cap1
                    ' keeps the days per year, not the total days.
                    If mTRABAJADOR.SueldoDiario > (DiasSueldo * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (DiasSueldo * 2) * mFINIQUITO.PrimaAntiguedad * mAutiguedadMeses
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAutiguedadMeses
                    End If

                End If

                ' This check uses the worker's Antiguedad, while the years come from the
                ' settlement's Antiguedad. When this and "F03" both hold, the same values are
                ' written twice.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    mAutiguedadMeses = mFINIQUITO.Antiguedad

                    If (mAutiguedadMeses - Convert.ToDouble(Decimal.Truncate(mAutiguedadMeses))) >= 0.49 Then
                        mAutiguedadMeses = Convert.ToDouble(Decimal.Add(Decimal.Truncate(mAutiguedadMeses), Decimal.One))
                    Else
                        mAutiguedadMeses = Convert.ToDouble(Decimal.Truncate(mAutiguedadMeses))
                    End If

                    If mTRABAJADOR.SueldoDiario > (DiasSueldo * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (DiasSueldo * 2) * mFINIQUITO.PrimaAntiguedad * mAutiguedadMeses
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAutiguedadMeses
                    End If

                End If

            End If
        Catch ex As Exception

            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 40B takes captured Cap1 as its amount. Its Total is then added to PGR1 as fully
    ''' taxable, whether captured or not, so any Total already on 40B counts too.
    ''' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs after this method in ProcesarCalculoFiniquito and can
    ''' overwrite 40B's Total, Exento and Gravado.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_( _
                                                  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
        Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOSGLOBAL = mCONCEPTOS
            mTRABAJADORGLOBAL = mTRABAJADOR

            If mCONCEPTOSGLOBAL("40B").Capturado Then

                mCONCEPTOSGLOBAL("40B").Total = mCONCEPTOsGLOBAL("40B").Cap1

            End If
            mCONCEPTOSGLOBAL("PGR1").Total += CDbl(mCONCEPTOSGLOBAL("40B").Total)
            mCONCEPTOSGLOBAL("40B").Exento = 0
            mCONCEPTOSGLOBAL("40B").Gravado = mCONCEPTOsGLOBAL("40B").Total - mCONCEPTOSGLOBAL("40B").Exento

        Catch ex As Exception

            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 41A takes Cap2, or Cap1 when Cap2 is zero, as its amount. When captured, it mirrors
    ''' the result into 53E. 41A's Total is always added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_( _
                                                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc

            mCONCEPTOSGLOBAL = mCONCEPTOS
            mTRABAJADORGLOBAL = mTRABAJADOR

            If mCONCEPTOSGLOBAL("41A").Capturado Then

                If mCONCEPTOSGLOBAL("41A").Cap2 <> 0 Then
                    mCONCEPTOSGLOBAL("41A").Total = mCONCEPTOsGLOBAL("41A").Cap2
                Else
                    mCONCEPTOSGLOBAL("41A").Total = mCONCEPTOsGLOBAL("41A").Cap1
                End If

                ' Concept 53E gets the same amount only on the captured path. Otherwise 53E keeps
                ' its previous value.
                mCONCEPTOSGLOBAL("53E").Total = mCONCEPTOsGLOBAL("41A").Total
            End If
            mCONCEPTOSGLOBAL("PGR1").Total += CDbl(mCONCEPTOSGLOBAL("41A").Total)

            mCONCEPTOSGLOBAL("41A").Exento = 0
            mCONCEPTOSGLOBAL("41A").Gravado = mCONCEPTOSGLOBAL("41A").Total - mCONCEPTOsGLOBAL("41A").Exento

        Catch ex As Exception

            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Concept 41C pays captured Cap1 days at SueldoDiario and copies that amount into 40B as fully
    ''' taxable. 41C's Total is always added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_( _
                                                   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
        Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOSGLOBAL = mCONCEPTOS
            mTRABAJADORGLOBAL = mTRABAJADOR
            If mCONCEPTOsGLOBAL("41C").Capturado = True Then
                mCONCEPTOSGLOBAL("41C").Total = mCONCEPTOsGLOBAL("41C").Cap1 * mTRABAJADORGLOBAL.SueldoDiario
                ' Only 40B's fields are replaced here. PGR1 receives just the 41C amount below,
                ' not the copied 40B amount.
                mCONCEPTOSGLOBAL("40B").Total = mCONCEPTOsGLOBAL("41C").Total
                mCONCEPTOsGLOBAL("40B").Exento = 0
                mCONCEPTOsGLOBAL("40B").Gravado = mCONCEPTOsGLOBAL("40B").Total - mCONCEPTOsGLOBAL("40B").Exento
            End If
            mCONCEPTOsGLOBAL("PGR1").Total += CDbl(mCONCEPTOsGLOBAL("41C").Total)
            mCONCEPTOsGLOBAL("41C").Exento = 0
            mCONCEPTOsGLOBAL("41C").Gravado = mCONCEPTOsGLOBAL("41C").Total - mCONCEPTOsGLOBAL("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker's savings fund (44) as a fully exempt amount. The amount is either
    ''' captured, or the balance of saving "54" plus this period's concept 42. EX44 is assigned
    ''' here, while p_44A_LiquidacionFondoAhorroEmpresa adds to it, so this method must run first
    ''' for EX44 to hold both parts.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador( _
                                                         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO


            mCONCEPTO = mCONCEPTOS("44")

            ' The first nonzero Cap among Cap1, Cap2 and Cap3 wins. With all three zero, the Total
            ' is 0.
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
                ' A missing "54" balance leaves Total and Exento as they were. This period's 42 is
                ' then added on top. Example: balance 5000 plus 42 of 250 gives 5250, all of it
                ' exempt.
                If Not mSALDOS("54") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("54").Saldo
                    mCONCEPTO.Exento = mSALDOS("54").Saldo
                End If
                mCONCEPTO.Total += CDbl(mCONCEPTOS("42").Total)
                mCONCEPTO.Exento += CDbl(mCONCEPTOS("42").Total)

                mCONCEPTOS("EX44").Total = mCONCEPTO.Exento
            End If

        Catch ex As Exception

            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Settles the employer's savings-fund part (44A) in the same way as
    ''' p_44_LiquidacionFondoAhorroTrabajador, using balance "54A". It adds its exempt amount to
    ''' EX44 instead of replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa( _
                                     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS("44A")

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
                ' Adding with += keeps the worker part already stored in EX44.
                mCONCEPTOs("EX44").Total += mCONCEPTO.Exento
            Else

                If Not mSALDOS("54A") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("54A").Saldo
                    mCONCEPTO.Exento = mSALDOS("54A").Saldo
                End If
                mCONCEPTO.Total += mCONCEPTOs("42").Total
                mCONCEPTO.Exento += mCONCEPTOs("42").Total
                ' Like the worker side, this period's 42 Total is added on top of the balance.
                mCONCEPTOs("EX44").Total += mCONCEPTO.Exento

            End If


        Catch ex As Exception

            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes grocery vouchers (45) and mirrors them into concept 49 with an exempt cap of one
    ''' daily base per counted day. The day count comes from DNOM when it is nonzero, otherwise from
    ''' DVIG, plus SEPD and DPEND. Captured Cap1 is taken as the amount and is fully exempt.
    ''' Otherwise the amount is SueldoDiario * days * a voucher rate that depends on the worker
    ''' type.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN( _
                               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
        Dim mPERIODOGLOBAL As CLS_PERIODO
        Dim mMANUALESGLOBAL As CLS_COLLECTION_CONCEPTOS
        Try
            mPERIODOGLOBAL = mPERIODO
            mTRABAJADORGLOBAL = mTRABAJADOR
            mCONCEPTOSGLOBAL = mCONCEPTOS
            mMANUALESGLOBAL = mANUALES


            Dim TrabajadorVigenteMesAnterior As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADORGLOBAL.Clave.Trim(), mPERIODOGLOBAL.Ejercicio, mPERIODOGLOBAL.MesAcumula)
            TrabajadorVigenteMesAnterior += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADORGLOBAL.Clave.Trim(), mPERIODOGLOBAL.Ejercicio, mPERIODOGLOBAL.MesAcumula)

            Dim mDias As Integer

            ' DNOM wins whenever it is nonzero, and DVIG is used only when DNOM is zero. When both
            ' are zero, mDias stays 0 before SEPD and DPEND are added. The sum is stored back in
            ' an Integer, so fractional days are rounded.
            If mCONCEPTOSGLOBAL("DVIG").Total <> 0 And mCONCEPTOSGLOBAL("DNOM").Total = 0 Then
                mDias = CInt(mCONCEPTOsGLOBAL("DVIG").Total)
            ElseIf mCONCEPTOsGLOBAL("DVIG").Total = 0 And mCONCEPTOsGLOBAL("DNOM").Total <> 0 Then
                mDias = CInt(mCONCEPTOsGLOBAL("DNOM").Total)
            ElseIf mCONCEPTOsGLOBAL("DVIG").Total <> 0 And mCONCEPTOsGLOBAL("DNOM").Total <> 0 Then
                mDias = CInt(mCONCEPTOsGLOBAL("DNOM").Total)
            End If

            '2015
            mDias = mDias + mCONCEPTOsGLOBAL("SEPD").Total + mCONCEPTOsGLOBAL("DPEND").Total

            'SI APLICA EXENTO POE UMA(DOBLE)
            Dim VEXE As Double = IIf(mCONCEPTOsGLOBAL("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Thirty daily bases divided by 30 below is simply one daily base per day. With a base
            ' of 100 and 15 days, the cap is 1500.
            Dim mSalarioMin As Double = VEXE * 30

            Dim mMontoPagadoDiasDominical As Double

            mMontoPagadoDiasDominical = mSalarioMin / 30 * mDias

            Dim mValesDespensaCP As Double
            Dim mMontoValesDespensa As Double = 0

            ' Reset so that a failure further down leaves 45 at zero rather than at a stale
            ' amount.
            mCONCEPTOsGLOBAL("45").Total = mMontoValesDespensa
            Dim mValesExento As Double
            ' A captured amount is fully exempt with no comparison against the cap.
            If mCONCEPTOsGLOBAL("45").Capturado Then
                mMontoValesDespensa = mCONCEPTOsGLOBAL("45").Cap1

                mCONCEPTOsGLOBAL("45").Total = mMontoValesDespensa

                mCONCEPTOsGLOBAL("49").Total = mCONCEPTOsGLOBAL("45").Total

                mCONCEPTOsGLOBAL("EX49").Total = mMontoValesDespensa

                mCONCEPTOsGLOBAL("49").Exento = mMontoValesDespensa
                mCONCEPTOsGLOBAL("49").Gravado = mCONCEPTOsGLOBAL("49").Total - mCONCEPTOsGLOBAL("49").Exento

            Else
                ' Worker types whose first character is "S" use ValesDespensaSp; every other type
                ' uses ValesDespensaCp.
                If Mid(mTRABAJADORGLOBAL.TipoTrabajador.Trim(), 1, 1) = "S" Then
                    mValesDespensaCP = gPARAMS02.ValesDespensaSp
                Else
                    mValesDespensaCP = gPARAMS02.ValesDespensaCp
                End If

                ' Example: SueldoDiario 400 * 15 days * a rate of 0.1 gives 600. That is under the
                ' 1500 cap, so all 600 is exempt.
                mMontoValesDespensa = mTRABAJADORGLOBAL.SueldoDiario * mDias * mValesDespensaCP

                mCONCEPTOsGLOBAL("45").Total = mMontoValesDespensa


                ' The exempt part is the smaller of the amount and the cap. An amount of 1800
                ' against 1500 leaves 300 in 49's Gravado.
                mValesExento = IIf(mCONCEPTOsGLOBAL("45").Total <= mMontoPagadoDiasDominical, mCONCEPTOsGLOBAL("45").Total, mMontoPagadoDiasDominical)

                mCONCEPTOsGLOBAL("49").Total = mCONCEPTOsGLOBAL("45").Total

                mCONCEPTOsGLOBAL("EX49").Total = mValesExento

                mCONCEPTOsGLOBAL("49").Exento = mValesExento

                mCONCEPTOsGLOBAL("49").Gravado = mCONCEPTOsGLOBAL("49").Total - mCONCEPTOsGLOBAL("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADORGLOBAL.Clave.Trim() & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement (45A) as fully taxable pay added to PGR1. A captured Cap2 is
    ''' paid as is. Otherwise a monthly Cap1 amount is prorated by days, only for company "005" with
    ''' branch "005" or "012" at month end, and capped at 30 daily bases rounded to a whole number.
    ''' When not captured, 45A stays at zero.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_( _
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
        Dim mANUALESGLOBAL As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOGLOBAL As CLS_PERIODO
        Try
            mCONCEPTOSGLOBAL = mCONCEPTOS
            mTRABAJADORGLOBAL = mTRABAJADOR
            mANUALESGLOBAL = mANUALES
            mPERIODOGLOBAL = mPERIODO

            Dim VALESDESPENSA As CLS_CONCEPTO = mCONCEPTOsGLOBAL("45A")

            ' Reset first, so that 45A is 0 when no branch below assigns it.
            VALESDESPENSA.Total = 0

            ' The basic kardex is loaded before the worker's fields are read below.
            mTRABAJADORGLOBAL.LoadKardexBasico()

            Dim Dias As Double
            Dim mAcumulado As Double
            Dim mTotalDeves As Double
            ' The number of days in the month of the period's start date is the divisor for
            ' categories other than "C".
            Dim DiasDelMes As Double = DateTime.DaysInMonth(Year(mPERIODOGLOBAL.FechaInicial), Month(mPERIODOGLOBAL.FechaInicial))

            ' Days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO. The DVAC value written by
            ' p_20A_VacacionesProporcion is included.
            Dias = mCONCEPTOsGLOBAL("DVIG").Total + mCONCEPTOsGLOBAL("DVAC").Total + mCONCEPTOsGLOBAL("SEPD").Total + mCONCEPTOsGLOBAL("DPEND").Total

            Dias -= mCONCEPTOsGLOBAL("DAUS").Total
            Dias += mCONCEPTOsGLOBAL("DIASO").Total
            mAcumulado = mANUALESGLOBAL("DVIG").AcumuladoMensual + mANUALESGLOBAL("DVAC").AcumuladoMensual + mANUALESGLOBAL("SEPD").AcumuladoMensual + mANUALESGLOBAL("DPEND").AcumuladoMensual
            mAcumulado -= mANUALESGLOBAL("DAUS").AcumuladoMensual
            mAcumulado += mANUALESGLOBAL("DIASO").AcumuladoMensual

            mTotalDeves = Dias + mAcumulado


            'SI APLICA EXENTO POE UMA(DOBLE)
            Dim VEXE As Double = IIf(mCONCEPTOsGLOBAL("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSalarioMin As Double = VEXE * 30
            ' Math.Round uses banker's rounding, so a cap of 3040.5 becomes 3040.
            mSalarioMin = Math.Round(mSalarioMin, 0)

            If mCONCEPTOsGLOBAL("45A").Capturado Then
                ' A captured Cap2 is neither prorated nor capped.
                If mCONCEPTOs("45A").Cap2 <> 0 Then
                    VALESDESPENSA.Total = mCONCEPTOs("45A").Cap2

                Else
                    If mTRABAJADORGLOBAL.ClaveCompania.Trim() = "005" And mPERIODOGLOBAL.IsMesFin = True And mTRABAJADORGLOBAL.ClaveSucursal.Trim() = "005" Then

                        If mTRABAJADORGLOBAL.CategoriaFactor.Trim() = "C" Then
                            ' Category "C" always divides by 30. Example: Cap1 3000 and 14 days
                            ' give 1400 for "C", and 3000 / 28 * 14 = 1500 in a 28-day month
                            ' otherwise.
                            VALESDESPENSA.Total = mCONCEPTOsGLOBAL("45A").Cap1 / 30 * Dias
                        Else
                            VALESDESPENSA.Total = mCONCEPTOsGLOBAL("45A").Cap1 / DiasDelMes * Dias
                        End If
                    End If

                    If mTRABAJADORGLOBAL.ClaveCompania.Trim() = "005" And mPERIODOGLOBAL.IsMesFin = True And mTRABAJADORGLOBAL.ClaveSucursal.Trim() = "012" Then

                        If mTRABAJADORGLOBAL.CategoriaFactor.Trim() = "C" Then
                            VALESDESPENSA.Total = mCONCEPTOsGLOBAL("45A").Cap1 / 30 * Dias
                        Else
                            VALESDESPENSA.Total = mCONCEPTOsGLOBAL("45A").Cap1 / DiasDelMes * Dias
                        End If
                    End If

                    ' The cap applies only on the prorated path. For other companies or branches,
                    ' Total stays 0 here and passes the check unchanged.
                    If VALESDESPENSA.Total > mSalarioMin Then
                        VALESDESPENSA.Total = mSalarioMin
                    End If

                End If

            End If


            ' Whatever 45A ends with, including zero, is added to PGR1 as taxable.
            mCONCEPTOsGLOBAL("PGR1").Total += CDbl(VALESDESPENSA.Total)
            VALESDESPENSA.Exento = 0
            VALESDESPENSA.Gravado = VALESDESPENSA.Total - VALESDESPENSA.Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    Public Function p_49Y_LiquidacionCajaAhorro( _
                                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS

            mCONCEPTO = mCONCEPTOS("49Y")
            mCONCEPTOSGLOBAL = mCONCEPTOS

            ' Concept 49Y takes the first nonzero Cap among Cap1, Cap2 and Cap3 when captured.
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
                If Not mSALDOS("49Y") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z takes the first nonzero Cap among Cap1, Cap2 and Cap3, but only when captured.
    ''' Otherwise its Total is left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja( _
                                                         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS

            mCONCEPTO = mCONCEPTOS("49Z")
            mCONCEPTOSGLOBAL = mCONCEPTOS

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

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Overridable, so a subclass can replace the settlement tax step while
    ''' ProcesarCalculoFiniquito keeps calling it at the same point.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try

            ' Runs after PERC, EXEN and PGR1 have been totaled. AplicaPagoSubs comes from the
            ' settlement record.
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 takes captured Cap1, or otherwise mirrors the grocery-voucher amount in 45, with
    ''' a negative 45 treated as zero. It must run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN( _
                              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSGLOBAL = mCONCEPTOS
            If mCONCEPTOsGLOBAL("53").Capturado Then
                mCONCEPTOsGLOBAL("53").Total = mCONCEPTOsGLOBAL("53").Cap1
            Else
                If mCONCEPTOsGLOBAL("45").Total < 0 Then
                    mCONCEPTOsGLOBAL("53").Total = 0
                Else
                    mCONCEPTOsGLOBAL("53").Total = mCONCEPTOsGLOBAL("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns the savings fund (54B) as the "54" balance, plus the "54A" balance (0 if missing),
    ''' plus twice this period's 42, minus the 54B already accumulated this year. Example: 5000 +
    ''' 5000 + 2 * 250 - 1000 = 9500.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador( _
                                              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            ' The annual accumulation is read before the branches, so a missing "54B" entry in
            ' mANUALES fails here even when the concept is captured.
            Dim FondoAnual As Double = mANUALES("54B").AcumuladoAnual
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS

            mCONCEPTO = mCONCEPTOS("54B")
            mCONCEPTOSGLOBAL = mCONCEPTOS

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
                If Not mSALDOS("54") Is Nothing Then
                    ' Everything depends on the "54" balance existing. Without it, Total keeps its
                    ' previous value.
                    mCONCEPTO.Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + mCONCEPTOSGLOBAL("42").Total * 2 - FondoAnual
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the union fee (58). Total is reset to zero and then set from captured Cap1, from a
    ''' fixed amount, from 3% of wage days for company "003", or from a monthly top-up for company
    ''' "009". Nothing is charged when DVIG is zero and the fee is not captured.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOGLOBAL As CLS_PERIODO
            Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
            Dim mANUALESGLOBAL As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSGLOBAL = mCONCEPTOS
            mPERIODOGLOBAL = mPERIODO
            mTRABAJADORGLOBAL = mTRABAJADOR
            mANUALESGLOBAL = mANUALES


            'SI APLICA EXENTO POE UMA(DOBLE)
            Dim mSalarioMin As Double = IIf(mCONCEPTOsGLOBAL("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mCONCEPTOsGLOBAL("58").Total = 0

            If mCONCEPTOsGLOBAL("58").Capturado = True Then
                mCONCEPTOsGLOBAL("58").Total = mCONCEPTOsGLOBAL("58").Cap1
            Else
                If mCONCEPTOsGLOBAL("DVIG").Total <> 0 Then
                    ' VB's And binds tighter than Or. So the fixed amount applies either to
                    ' category "S" workers outside the listed companies when CuotaSindicalMonto is
                    ' nonzero, or to any company "005" worker outside branch "005", whatever the
                    ' category or amount.
                    If mTRABAJADORGLOBAL.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADORGLOBAL.ClaveCompania.Trim() <> "001" And mTRABAJADORGLOBAL.ClaveCompania.Trim() <> "002" And mTRABAJADORGLOBAL.ClaveCompania.Trim() <> "003" And mTRABAJADORGLOBAL.ClaveCompania.Trim() <> "004" And mTRABAJADORGLOBAL.ClaveCompania.Trim() <> "006" And mTRABAJADORGLOBAL.ClaveCompania.Trim() <> "012" And mTRABAJADORGLOBAL.ClaveCompania.Trim() <> "009") Or mTRABAJADORGLOBAL.ClaveCompania.Trim() = "005" And mTRABAJADORGLOBAL.ClaveSucursal.Trim() <> "005" Then
                        mCONCEPTOsGLOBAL("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If mTRABAJADORGLOBAL.CategoriaFactor.Trim() = "S" Then
                            If mTRABAJADORGLOBAL.ClaveCompania.Trim() = "003" Then
                                ' Example: SueldoDiario 400 * 0.03 * 15 DNOM days gives 180.
                                mCONCEPTOsGLOBAL("58").Total = mTRABAJADORGLOBAL.SueldoDiario * 0.03 * mCONCEPTOsGLOBAL("DNOM").Total
                            End If
                            If mTRABAJADORGLOBAL.ClaveCompania.Trim() = "009" And mCONCEPTOsGLOBAL("DNOM").Total > 0 Then
                                ' Company "009": twice the fee minus what 58 accumulated this
                                ' month.
                                mCONCEPTOsGLOBAL("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALESGLOBAL("58").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58A tops up to 69 per month for category "S" workers of companies "009" or "012" who
    ''' have at least one payroll day. Captured Cap1 replaces the top-up.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim mANUALESGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOGLOBAL As CLS_PERIODO
            Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc

            mCONCEPTOSGLOBAL = mCONCEPTOS
            mANUALESGLOBAL = mANUALES
            mPERIODOGLOBAL = mPERIODO
            mTRABAJADORGLOBAL = mTRABAJADOR

            If mTRABAJADORGLOBAL.ClaveCompania.Trim() = "009" Or mTRABAJADORGLOBAL.ClaveCompania.Trim() = "012" Then
                If mTRABAJADORGLOBAL.CategoriaFactor.Trim() = "S" And mCONCEPTOsGLOBAL("DNOM").Total >= 1 Then

                    If mCONCEPTOsGLOBAL("58A").Capturado = True Then
                        mCONCEPTOsGLOBAL("58A").Total = mCONCEPTOsGLOBAL("58A").Cap1
                    Else
                        ' The charge is 69 minus what was already deducted this month: with 23
                        ' accumulated it is 46. At 69 or more, Total is left untouched.
                        If mANUALESGLOBAL("58A").AcumuladoMensual < 69 Then
                            mCONCEPTOsGLOBAL("58A").Total = 69 - mANUALESGLOBAL("58A").AcumuladoMensual
                        End If

                    End If
                End If
            End If
        Catch ex As Exception

            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' The same monthly top-up pattern as 58A, here toward 5 per month for concept 58B.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim mANUALESGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOGLOBAL As CLS_PERIODO
            Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc

            mCONCEPTOSGLOBAL = mCONCEPTOS
            mANUALESGLOBAL = mANUALES
            mPERIODOGLOBAL = mPERIODO
            mTRABAJADORGLOBAL = mTRABAJADOR

            If mTRABAJADORGLOBAL.ClaveCompania.Trim() = "009" Or mTRABAJADORGLOBAL.ClaveCompania.Trim() = "012" Then
                If mTRABAJADORGLOBAL.CategoriaFactor.Trim() = "S" And mCONCEPTOsGLOBAL("DNOM").Total >= 1 Then
                    If mCONCEPTOsGLOBAL("58B").Capturado Then
                        mCONCEPTOsGLOBAL("58B").Total = mCONCEPTOsGLOBAL("58B").Cap1
                    Else
                        ' With 2 accumulated this month the charge is 3. At 5 or more, Total is
                        ' left untouched.
                        If mANUALESGLOBAL("58B").AcumuladoMensual < 5 Then
                            mCONCEPTOsGLOBAL("58B").Total = 5 - mANUALESGLOBAL("58B").AcumuladoMensual
                        End If

                    End If
                End If
            End If
        Catch ex As Exception

            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Sets the housing insurance (66) only when the credit deduction 56 is nonzero. The amount is
    ''' captured, or a top-up so the bimonthly total reaches PolizaSeguroInfonavit.
    ''' ProcesarCalculoFiniquito calls this only when DVIG &gt; 0, after d_56_CreditoInfonavit under
    ''' the same condition.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_( _
                             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
            Dim mPERIODOGLOBAL As CLS_PERIODO
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim mMANUALESGLOBAL As CLS_COLLECTION_CONCEPTOS

            mTRABAJADORGLOBAL = mTRABAJADOR
            mPERIODOGLOBAL = mPERIODO
            mCONCEPTOSGLOBAL = mCONCEPTOS
            mMANUALESGLOBAL = mANUALES


            If mCONCEPTOsGLOBAL("56").Total <> 0 Then
                If mCONCEPTOsGLOBAL("66").Capturado = True Then
                    ' The first nonzero Cap wins. With all three zero, Total ends as Cap1, which
                    ' is 0.
                    If mCONCEPTOsGLOBAL("66").Cap1 <> 0 Then
                        mCONCEPTOsGLOBAL("66").Total = mCONCEPTOsGLOBAL("66").Cap1
                    ElseIf mCONCEPTOsGLOBAL("66").Cap2 <> 0 Then
                        mCONCEPTOsGLOBAL("66").Total = mCONCEPTOsGLOBAL("66").Cap2
                    ElseIf mCONCEPTOsGLOBAL("66").Cap3 <> 0 Then
                        mCONCEPTOsGLOBAL("66").Total = mCONCEPTOsGLOBAL("66").Cap3
                    Else
                        mCONCEPTOsGLOBAL("66").Total = mCONCEPTOsGLOBAL("66").Cap1
                    End If

                Else
                    ' Example: a policy amount of 15 with 10 already charged this bimester gives
                    ' 5. Once the accumulated amount reaches the policy amount, the charge is 0.
                    If mMANUALESGLOBAL("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mCONCEPTOsGLOBAL("66").Total = gPARAMS02.PolizaSeguroInfonavit - mMANUALESGLOBAL("66").AcumuladoBimestral
                    Else
                        mCONCEPTOsGLOBAL("66").Total = 0
                    End If


                End If
            Else
                mCONCEPTOsGLOBAL("66").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 takes captured Cap1 as its amount. When it is not captured, its Total is left as
    ''' it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
        Dim mPERIODOGLOBAL As CLS_PERIODO
        Try
            'HACER DESDE EL FORMS y UTILIZO MANIPULACION DIRECTA(OJO)
            mCONCEPTOSGLOBAL = mCONCEPTOS
            mTRABAJADORGLOBAL = mTRABAJADOR
            mPERIODOGLOBAL = mPERIODO


            If mCONCEPTOsGLOBAL("99").Capturado = True Then
                mCONCEPTOsGLOBAL("99").Total = mCONCEPTOsGLOBAL("99").Cap1
            End If

        Catch ex As Exception

            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Counts sick-leave days (DINCAP) as absence rows of type "I" in the cut-off or period window.
    ''' The window starts no earlier than the worker's last movement when that movement falls inside
    ''' it. A captured Cap1 replaces the count.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
            Dim mPERIODOGLOBAL As CLS_PERIODO
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim Fecha_Inicio As Integer = 0
            Dim Fecha_Corte As Integer = 0

            mTRABAJADORGLOBAL = mTRABAJADOR
            mCONCEPTOSGLOBAL = mCONCEPTOS
            mPERIODOGLOBAL = mPERIODO

            Dim mDiasIncapacidad As Integer = 0

            If mCONCEPTOsGLOBAL("DINCAP").Capturado = True Then
                mCONCEPTOsGLOBAL("DINCAP").Total = mCONCEPTOsGLOBAL("DINCAP").Cap1
            Else

                Dim mFechaInicioProporcion, mFechaFinProporcion As Date 'Fecha de corte del ausentismo

                ' TipoCorteIncapacidades "A" uses the cut-off dates, and any other value uses the
                ' period dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicioProporcion = mPERIODOGLOBAL.FechaCorteInicial
                    mFechaFinProporcion = mPERIODOGLOBAL.FechaCorteFinal
                Else
                    mFechaInicioProporcion = mPERIODOGLOBAL.FechaInicial
                    mFechaFinProporcion = mPERIODOGLOBAL.FechaFinal
                End If

                ' A movement date inside the window moves its start forward, so absences before
                ' that movement are not counted.
                If mTRABAJADORGLOBAL.FechaUltimoMov >= mFechaInicioProporcion And mTRABAJADORGLOBAL.FechaUltimoMov <= mFechaFinProporcion Then
                    mFechaInicioProporcion = mTRABAJADORGLOBAL.FechaUltimoMov
                End If

                Dim mTablaAusentismos As DataTable = mTRABAJADORGLOBAL.GetAusentismos()
                Dim mFiltro As String

                Dim mRows As DataRow()
                If Not mTablaAusentismos Is Nothing Then
                    mFiltro = "(" & "fecha_ausentismo" _
                                & ">=#" & Format(mFechaInicioProporcion, "MM/dd/yyyy") _
                                & "#) AND (" & "fecha_ausentismo" _
                                & "<=#" & Format(mFechaFinProporcion, "MM/dd/yyyy") _
                                & "#) AND (" & "tipo_ausentismo" _
                                & " IN ('I'))"

                    mRows = mTablaAusentismos.Select(mFiltro)
                    ' Each matching row counts as one day. Without an absence table, the count
                    ' stays 0.
                    mDiasIncapacidad = mRows.Length
                End If

                mCONCEPTOsGLOBAL("DINCAP").Total = mDiasIncapacidad
            End If

        Catch ex As Exception

            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Counts unexcused absences (DIASF) when PagoVigencia is "NO". For payroll type "1", the count
    ''' is capped at 6. A captured Cap1 replaces the count. With any other PagoVigencia value and no
    ''' capture, DIASF is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
            Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOGLOBAL As CLS_PERIODO

            mTRABAJADORGLOBAL = mTRABAJADOR
            mCONCEPTOSGLOBAL = mCONCEPTOS
            mPERIODOGLOBAL = mPERIODO


            Dim mDiasFalta As Integer = 0

            If mCONCEPTOsGLOBAL("DIASF").Capturado = True Then
                mCONCEPTOsGLOBAL("DIASF").Total = mCONCEPTOsGLOBAL("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFiltro As String
                    Dim mRows As DataRow()

                    Dim mFechaInicioProporcion, mFechaFinProporcion As Date 'Fecha de corte del ausentismo

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicioProporcion = mPERIODOGLOBAL.FechaCorteInicial
                        mFechaFinProporcion = mPERIODOGLOBAL.FechaCorteFinal
                    Else
                        mFechaInicioProporcion = mPERIODOGLOBAL.FechaInicial
                        mFechaFinProporcion = mPERIODOGLOBAL.FechaFinal
                    End If

                    If mTRABAJADORGLOBAL.FechaUltimoMov >= mFechaInicioProporcion And mTRABAJADORGLOBAL.FechaUltimoMov <= mFechaFinProporcion Then
                        mFechaInicioProporcion = mTRABAJADORGLOBAL.FechaUltimoMov
                    End If

                    ' The filter selects this worker's rows in the shared gdtFALTAS table by key
                    ' alone. Doubled apostrophes keep the literal valid.
                    mFiltro = "(cve146='" & Replace(mTRABAJADORGLOBAL.Clave.Trim(), "'", "''") & "')"

                    mRows = gdtFALTAS.Select(mFiltro)

                    mDiasFalta = mRows.Length

                    ' Example: 8 rows for payroll type "1" are counted as 6. Other payroll types
                    ' keep the full count.
                    If mTRABAJADORGLOBAL.ClaveTipoNomina.Trim() = "1" And mDiasFalta > 6 Then
                        mDiasFalta = 6
                    End If
                    mCONCEPTOsGLOBAL("DIASF").Cap1 = mDiasFalta
                    mCONCEPTOsGLOBAL("DIASF").Total = mDiasFalta

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets worked days (DVIG) as DiasTrabajados minus the vacation days in DVAC, floored at zero.
    ''' A captured value or a nonzero Cap1 replaces the calculation.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN( _
                                           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
        Dim mPERIODOGLOBAL As CLS_PERIODO
        Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
        Dim mDiasAusentismos As Integer = 0
        Try

            mTRABAJADORGLOBAL = mTRABAJADOR
            mPERIODOGLOBAL = mPERIODO
            mCONCEPTOSGLOBAL = mCONCEPTOS

            ' A nonzero Cap1 is taken even when Capturado is off.
            If mCONCEPTOSGLOBAL("DVIG").Cap1 <> 0 Or mCONCEPTOsGLOBAL("DVIG").Capturado = True Then
                mCONCEPTOsGLOBAL("DVIG").Total = mCONCEPTOsGLOBAL("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then


                    If mTRABAJADORGLOBAL.TipoTrabajador.Trim() <> "SA" Then
                        If mPERIODOGLOBAL.IsMesFin Then
                            ' Worked days are capped at 15 only when PagoConfianza is on, the
                            ' worker type is not "SA", the period ends a month and has at least 15
                            ' days. Example: 16 worked days and 2 vacation days give 13. Every
                            ' other combination uses DiasTrabajados - DVAC.
                            If mPERIODOGLOBAL.Dias >= 15 Then
                                If mTRABAJADORGLOBAL.DiasTrabajados > 15 Then
                                    mCONCEPTOsGLOBAL("DVIG").Total = 15 - mCONCEPTOsGLOBAL("DVAC").Total
                                Else
                                    mCONCEPTOsGLOBAL("DVIG").Total = mTRABAJADORGLOBAL.DiasTrabajados - mCONCEPTOsGLOBAL("DVAC").Total

                                End If

                            Else
                                mCONCEPTOsGLOBAL("DVIG").Total = mTRABAJADORGLOBAL.DiasTrabajados - mCONCEPTOsGLOBAL("DVAC").Total
                            End If
                        Else
                            mCONCEPTOsGLOBAL("DVIG").Total = mTRABAJADORGLOBAL.DiasTrabajados - mCONCEPTOsGLOBAL("DVAC").Total
                        End If
                    Else
                        mCONCEPTOsGLOBAL("DVIG").Total = mTRABAJADORGLOBAL.DiasTrabajados - mCONCEPTOsGLOBAL("DVAC").Total
                    End If
                Else
                    mCONCEPTOsGLOBAL("DVIG").Total = mTRABAJADORGLOBAL.DiasTrabajados - mCONCEPTOsGLOBAL("DVAC").Total
                End If
            End If

            ' Vacation days can exceed worked days, so a negative result is raised to 0.
            If mCONCEPTOsGLOBAL("DVIG").Total < 0 Then
                mCONCEPTOsGLOBAL("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORGLOBAL.Clave.Trim() & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the cut-off dates, stores the count
    ''' in DAUS and subtracts it from DVIG, floored at zero. Because it subtracts from the DVIG
    ''' already present, it must run after DVIG is set, and running it twice subtracts twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORGLOBAL As CLS_TRABAJADORc
        Dim mCONCEPTOSGLOBAL As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOGLOBAL As CLS_PERIODO
        Dim dw As DataTable
        Dim dwf As DataRow()
        Dim mFiltro As String
        Dim mDiasFaltas As Integer
        Try


            mTRABAJADORGLOBAL = mTRABAJADOR
            mCONCEPTOSGLOBAL = mCONCEPTOS
            mPERIODOGLOBAL = mPERIODO

            Dim mMesCorte As Integer = CInt(mPERIODOGLOBAL.FechaCorteFinal.Month.ToString()) - 1
            Dim mAnioCorte As Integer = CInt(mPERIODOGLOBAL.FechaCorteFinal.Year.ToString())

            If mMesCorte <= 0 Then
                mMesCorte = 12
                mAnioCorte = mAnioCorte - 1
            End If

            Dim mFecha1 As Date = New Date(mAnioCorte, mMesCorte, 23)

            Dim mFecha2 As Date = New Date(mPERIODOGLOBAL.FechaCorteFinal.Year, mPERIODOGLOBAL.FechaCorteFinal.Month, 22)

            dw = mTRABAJADORGLOBAL.GetAusentismos()

            ' Without an absence table, mDiasFaltas keeps its default of 0, so DAUS becomes 0 and
            ' DVIG is unchanged.
            If Not dw Is Nothing Then
                mFiltro = "(" & "fecha_ausentismo" _
                            & ">=#" & Format(mPERIODOGLOBAL.FechaCorteInicial, "MM/dd/yyyy") _
                            & "#) AND (" & "fecha_ausentismo" _
                            & "<=#" & Format(mPERIODOGLOBAL.FechaCorteFinal, "MM/dd/yyyy") _
                            & "#) AND (" & "tipo_ausentismo" _
                            & " IN ('F','I','O','P','R','S','PE'))"
                dwf = dw.Select(mFiltro)
                mDiasFaltas = dwf.Length
            End If

            mCONCEPTOsGLOBAL("DAUS").Total = 0

            mCONCEPTOsGLOBAL("DAUS").Total = mDiasFaltas

            ' Example: DVIG 15 with 3 absences leaves 12. Five absences against DVIG 4 would give
            ' -1, which the next check raises to 0.
            mCONCEPTOsGLOBAL("DVIG").Total -= mCONCEPTOsGLOBAL("DAUS").Total

            If mCONCEPTOsGLOBAL("DVIG").Total < 0 Then
                mCONCEPTOsGLOBAL("DVIG").Total = 0
            End If

        Catch ex As Exception

            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Rounds the net pay (TOTA = PERC - DEDU) to a whole amount. The rounding difference goes into
    ''' REDO and is added to DEDU, so that PERC - DEDU again equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOsGLOBAL As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOsGLOBAL = mCONCEPTOS

            mCONCEPTOsGLOBAL("TOTA").Total = mCONCEPTOsGLOBAL("PERC").Total - mCONCEPTOsGLOBAL("DEDU").Total

            ' Math.Round uses banker's rounding, so a net of 1234.5 becomes 1234 and leaves REDO =
            ' 0.5.
            Dim REDONDEO As Double = System.Math.Round(mCONCEPTOsGLOBAL("TOTA").Total, 0)

            Dim CTA_REDON As Double = (mCONCEPTOsGLOBAL("TOTA").Total) - REDONDEO

            CTA_REDON = System.Math.Round(CTA_REDON, 2)

            ' Example: a net of 1234.56 rounds to 1235, so REDO = -0.44. Adding it lowers DEDU by
            ' 0.44.
            mCONCEPTOsGLOBAL("REDO").Total = CTA_REDON

            mCONCEPTOsGLOBAL("TOTA").Total = REDONDEO

            mCONCEPTOsGLOBAL("DEDU").Total += mCONCEPTOsGLOBAL("REDO").Total

        Catch ex As Exception

            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Makes the exempt and taxable split for the indemnity concepts through
    ''' EXENTOS_INDEMNIZACION_G_. It runs after 32, 32A, 32B and 33 have their Totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_( _
                                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception

            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Runs the complete settlement for one worker. The order is: day counters; perceptions; totals
    ''' for PERC, EXEN and PGR1; applied balances and deductions; tax; deductions; provisions; then
    ''' the PERC, DEDU and net totals. Later steps read Totals that earlier steps wrote, so
    ''' reordering calls changes results. LiqPrestamos is passed on only to
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try

            ' Day counters run first because the perception formulas below read DIASF, DAUS, DVAC,
            ' DVIG, DNOM and SEPD.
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

            ' DVIG and DNOM are set here, before any formula that prorates by days.
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh-day counter runs only for weekly periods whose payroll type is not "6".
            If mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim() <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The "F" argument passed to this and several other shared formulas marks the call as
            ' part of a settlement run.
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

            ' Overtime must run before any step that totals PGR1, because it adds its taxable
            ' parts to PGR1 directly.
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

            ' The Sunday premium can clear its own Capturado flag when the worker is excluded.
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The proportional vacation step must come before 20B and 21. It fills DVAC and may
            ' seed concept 21 with vacation days.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Reads the 21 state left by p_20A_VacacionesProporcion to choose between the captured
            ' and the proportional premium.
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

            ' Uses the annual EX30 accumulation to limit this year's bonus exemption.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The four indemnity and seniority concepts must all have their Totals before
            ' c_EXENTOS_INDEMNIZACION_ splits them.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Runs before p_41C_PREMIO_ASISTENCIA_CC_FIN_, which may overwrite 40B afterwards.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The grocery vouchers set 45 and 49 before d_53_VALES_DESPENSA_FIN mirrors 45 into
            ' 53.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The remaining perceptions are applied before the PERC, EXEN and PGR1 totals are
            ' built from all concepts.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC, EXEN and PGR1 are totaled here so the tax step below sees every perception.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The tax step gets the settlement's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing-credit deduction is computed only when worked days remain after
            ' absences. d_66_SEGURO_VIVIENDA_FIN_ below depends on its result.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing insurance is skipped under the same DVIG condition. Otherwise it would
            ' find a zero 56 anyway.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Provisions are computed after all perceptions and deductions are final.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is totaled again after the provisions, then DEDU and the electronic-pay step.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception

            ' Each formula in this class catches its own exceptions. This outer handler shows
            ' errors from calls that let theirs through, and stops the remaining steps.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)

        End Try


    End Sub


#End Region

End Class
