' Computes one worker's pay and severance concepts as methods of the partial class CLS_NORBEREX.
' Each method reads and writes entries of the shared mCONCEPTOS collection, keyed by concept code.
' In each method a captured entry takes its amount from Cap1, Cap2 or Cap3; otherwise a formula
' uses worker, period, yearly or severance data. Most methods then split Total into Exento and
' Gravado. The year-end bonus and profit-sharing methods cap the exempt part using
' GetSalarioMinimo_ and add any excess to the running PGR2 or PGR3 totals. Any exception is shown
' in a message box and swallowed, leaving the concept as far as it got.
Option Strict Off
Option Explicit On
Imports CONEXION.DB.SQL
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.TRABAJADORES
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS.COLLECTIONS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO
    ''' <summary>
    ''' A captured concept 22 takes the first nonzero of Cap1, Cap2 and Cap3, in that order, so Cap1
    ''' = 0, Cap2 = 150, Cap3 = 90 gives a Total of 150. If none of the three is nonzero, Total
    ''' becomes 0. An uncaptured entry keeps whatever Total it already held. In both cases the whole
    ''' Total is reported as taxable.
    ''' </summary>
    Function p_22_AyudaTransporte(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("22")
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
                ' Exento is forced to zero, so Gravado always equals Total for this concept.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_AyudaTransporte : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero selection as concept 22, applied to concept 23. An uncaptured
    ''' entry keeps its existing Total, and the whole amount is taxable.
    ''' </summary>
    Function p_23_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("23")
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
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_Comisiones : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Uses the same first-nonzero Cap selection for concept 24, with no exempt part. An uncaptured
    ''' entry is left with the Total it arrived with.
    ''' </summary>
    Function p_24_AyudaRenta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("24")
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
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_AyudaRenta : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured concept 26 uses the first-nonzero Cap rule. Otherwise the amount is computed from
    ''' net days and the SalarioMinimoDf parameter, and the result is fully taxable in either case.
    ''' </summary>
    Function p_26_Inscentivo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The day count comes from the Totals of the DVIG and DICG concepts, so those must
                ' already be computed before this method runs. The worker's incapacity and absence
                ' days are then subtracted, e.g. 15 + 0 − 1 − 1 = 13.
                Dim DiasCalculo As Integer = .Item("DVIG").Total + .Item("DICG").Total
                DiasCalculo = DiasCalculo - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo
                With .Item("26")
                    Dim SalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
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
                        ' Branch keys whose first two characters, after trimming, are "29" get no
                        ' incentive; a key shorter than two characters can never match. Otherwise
                        ' the amount is days × SalarioMinimoDf × 0.215, e.g. 13 × 100 × 0.215 =
                        ' 279.5.
                        If Mid(mTRABAJADOR.ClaveSucursal.Trim(), 1, 2) = "29" Then
                            mCONCEPTOS.Item("26").Total = 0
                        Else
                            mCONCEPTOS.Item("26").Total = (DiasCalculo) * SalarioMinimoDf * 0.215
                        End If

                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_26_Inscentivo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies the first-nonzero Cap selection to concept 27. An uncaptured entry keeps its current
    ''' Total, which is then taxed in full.
    ''' </summary>
    Function p_27_Bono(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("27")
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
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_Bono : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies the same rule as the other flat concepts to concept 28: the captured amount or the
    ''' existing Total becomes fully taxable.
    ''' </summary>
    Function p_28_BonoFidelidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("28")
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
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_BonoFidelidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the first-nonzero Cap selection to concept 29, with Exento zero and Gravado equal to
    ''' Total.
    ''' </summary>
    Function p_29_GratificacionUA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("29")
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
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_GratificacionUA : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the bonus for concept 30 and splits it against a yearly exempt limit. The exempt
    ''' share goes to EX30, and any taxable excess is added to PGR2.
    ''' </summary>
    Function p_30_Aguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mSalarioMinimo As Double
        Try
            With mCONCEPTOS
                ' When the entry is captured, Cap1 is read as a number of days and multiplied by
                ' the daily wage, while Cap2 is a ready amount. Cap3 is not consulted.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' When the entry is not captured, Cap1 is still treated as days, so it must
                    ' have been filled before this call; with Cap1 = 0 the bonus is 0.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' The exempt limit is 30 times the minimum wage, less the exemption already
                ' accumulated for the year in mANUALES EX30, e.g. 100 × 30 − 1000 = 2000.
                mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mSalarioMinimo -= mANUALES.Item("EX30").AcumuladoAnual
                ' A negative remainder is floored at 0, and a zero limit is then raised to 0.01.
                ' So once the yearly exemption is used up, any positive bonus gets 0.01 exempt
                ' rather than nothing.
                mSalarioMinimo = IIf(mSalarioMinimo < 0, 0, mSalarioMinimo)
                mSalarioMinimo = IIf(mSalarioMinimo = 0, 0.01, mSalarioMinimo)
                ' Example with a limit of 2000 and a Total of 2500: EX30 and Exento become 2000,
                ' Gravado becomes 500, and PGR2 grows by 500. PGR2 is added to, not assigned, so
                ' running this twice on the same collection counts the excess twice.
                If .Item("30").Total > mSalarioMinimo Then
                    .Item("EX30").Total = mSalarioMinimo
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mSalarioMinimo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' A Total within the limit is fully exempt, so the amount added to PGR2 here
                    ' is zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Performs the same calculation as p_30_Aguinaldo for concept 30A. It shares EX30 and PGR2
    ''' with concept 30, so whichever of the two runs last decides the Total of EX30.
    ''' </summary>
    Function p_30A_Aguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mSalarioMinimo As Double
        Try
            With mCONCEPTOS
                If .Item("30A").Capturado Then
                    If .Item("30A").Cap1 <> 0 Then
                        .Item("30A").Total = .Item("30A").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30A").Cap2 <> 0 Then
                        .Item("30A").Total = .Item("30A").Cap2
                    Else
                        .Item("30A").Total = 0
                    End If
                Else
                    .Item("30A").Total = .Item("30A").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mSalarioMinimo -= mANUALES.Item("EX30").AcumuladoAnual

                ' Here a limit of zero stays zero. With the yearly exemption used up, the whole
                ' Total goes to Gravado and to PGR2.
                mSalarioMinimo = IIf(mSalarioMinimo < 0, 0, mSalarioMinimo)
                If .Item("30A").Total > mSalarioMinimo Then
                    .Item("EX30").Total = mSalarioMinimo
                    .Item("PGR2").Total += (.Item("30A").Total - .Item("EX30").Total)
                    .Item("30A").Exento = mSalarioMinimo
                    .Item("30A").Gravado = .Item("30A").Total - .Item("30A").Exento

                Else
                    .Item("EX30").Total = .Item("30A").Total
                    .Item("PGR2").Total += (.Item("30A").Total - .Item("EX30").Total)
                    .Item("30A").Exento = .Item("30A").Total
                    .Item("30A").Gravado = .Item("30A").Total - .Item("30A").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30A_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates the year-end bonus for concept 30 by the days worked up to FechaBaja, minus absence
    ''' days read from the worker's absence table. It then applies the same exempt split against
    ''' EX30 and PGR2 as the other bonus methods.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim SCINDICAL As Integer
        Dim mDiasLaborado As Integer
        Dim mAguinaldoProporcion As Double
        Dim mAguinaldoAux As Double
        Dim mDiasLaborals As Integer
        Dim tabquery As System.Data.DataTable
        Dim mWHERE As String
        Dim mFECHAINICIO As Date
        Dim mFILTRO() As System.Data.DataRow
        Dim mSalarioMinimo As Double
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    ' In this method a captured Cap1 is a ready amount, not a number of days as in
                    ' p_30_Aguinaldo.
                    If mCONCEPTOS.Item("30").Capturado Then
                        If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                        ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                        Else
                            mCONCEPTOS.Item("30").Total = 0
                        End If
                    Else
                        ' The count starts on January 1 of the FechaBaja year, or on the hire
                        ' date if that is later.
                        mFECHAINICIO = New Date(.FechaBaja.Year, 1, 1)
                        If .FechaIngreso >= mFECHAINICIO Then
                            mFECHAINICIO = .FechaIngreso
                        End If
                        mDiasLaborals = 0
                        ' GetAusentismos may return Nothing, in which case no days are deducted.
                        tabquery = .GetAusentismos
                        If Not tabquery Is Nothing Then
                            ' The filter uses DataTable expression syntax, where dates sit between
                            ' # signs in month/day/year order. Each matching row of type F, P, X
                            ' or S within the inclusive range counts as one day off.
                            mWHERE = "(fecha_ausentismo>=#" & Format(mFECHAINICIO, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & Format(.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('F','P','X','S'))"
                            mFILTRO = tabquery.Select(mWHERE)
                            mDiasLaborals = mFILTRO.Length
                        End If
                        ' Worked days are the inclusive span minus the days off. From January 1 to
                        ' March 31 of a non-leap year, DateDiff gives 89; minus 2 absences that is
                        ' 87, plus 1 for the end day gives 88. A FechaBaja before the start date
                        ' gives 0 instead.
                        mDiasLaborado = DateDiff(DateInterval.Day, mFECHAINICIO, .FechaBaja)
                        mDiasLaborado -= mDiasLaborals
                        If .FechaBaja >= mFECHAINICIO Then
                            mDiasLaborado += 1
                        Else
                            mDiasLaborado = 0
                        End If
                        ' The yearly bonus days are prorated over 365. With PrestacionAguinaldo 15
                        ' and 88 days, Cap1 becomes about 3.62 days, and Total is that figure
                        ' times SueldoDiario.
                        mAguinaldoProporcion = (.PrestacionAguinaldo / 365)
                        SCINDICAL = mDiasLaborado
                        mAguinaldoAux = mAguinaldoProporcion * SCINDICAL * .SueldoDiario
                        mCONCEPTOS.Item("30").Cap1 = mAguinaldoProporcion * SCINDICAL
                        mCONCEPTOS.Item("30").Total = mAguinaldoAux
                    End If
                End With
                ' The exemption cap follows the same rule as in p_30_Aguinaldo, but without the
                ' 0.01 floor.
                mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mSalarioMinimo -= mANUALES.Item("EX30").AcumuladoAnual
                mSalarioMinimo = IIf(mSalarioMinimo < 0, 0, mSalarioMinimo)
                If .Item("30").Total > mSalarioMinimo Then
                    .Item("EX30").Total = mSalarioMinimo
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mSalarioMinimo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_NORBEREX_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits the profit-sharing payment of concept 31 into exempt and taxable parts. An uncaptured
    ''' entry keeps its existing Total before the split.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mPTU As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("31").Capturado Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If
                        ' The exempt limit is 15 times the minimum wage, with no deduction for
                        ' earlier payments in the year. For example, a minimum of 100 gives 1500,
                        ' so a Total of 1800 yields 1500 exempt and 300 taxable, and adds 300 to
                        ' PGR3.
                        mPTU = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If .Item("31").Total > mPTU Then
                            .Item("EX31").Total = mPTU
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = mPTU
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a captured entry is touched. Its Total is Cap1 as given, even when zero, and is fully
    ''' taxable; an uncaptured entry is left as it is.
    ''' </summary>
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                    .Item("31A").Exento = 0
                    .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capturado is not checked here. Total takes the first nonzero Cap value, and if all three are
    ''' zero it keeps its previous value. That Total is then added to PGR1, so each call adds it
    ''' again.
    ''' </summary>
    Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the severance gratuity for concept 32. Only Total and Cap1 are set; Exento and
    ''' Gravado are left as they were.
    ''' </summary>
    Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado Then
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
                    ' When the entry is not captured, the severance record is tried in the order
                    ' amount, months, days, and Cap1 is back-filled with the equivalent days.
                    ' IndemnizacionMonto 6000 with SueldoDiario 200 gives Cap1 = 30;
                    ' IndemnizacionMeses 3 gives Cap1 = 90 and Total 18000. If all three are zero,
                    ' Total and Cap1 stay unchanged.
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the severance amount for concept 32A from the captured Caps or from the seniority
    ''' fields of mFINIQUITO. Only Total and Cap1 are written.
    ''' </summary>
    Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim Antiguedad As Double
        Try
            With mCONCEPTOS.Item("32A")
                If .Capturado Then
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
                    ' Seniority is reduced to whole years whichever branch runs, e.g. 5.7 becomes
                    ' 5. Decimal.Truncate converts the Double to Decimal and back.
                    Antiguedad = mTRABAJADOR.Antiguedad
                    If Antiguedad - Decimal.Truncate(Antiguedad) > 0.5 Then
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    ' Only the days option is multiplied by the years: AntiguedadDias 20,
                    ' SueldoDiario 200 and 5 years give 20000. The amount and months options
                    ' ignore seniority.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario * Antiguedad
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the seniority premium for concept 33 from whole years of seniority and a daily base
    ''' capped by the minimum wage. Only Total and Cap1 are written.
    ''' </summary>
    Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim Antiguedad As Double
        Dim SalarioMinimo As Double
        Try
            With mCONCEPTOS.Item("33")
                ' The daily base is capped at twice the minimum wage in both the captured and the
                ' computed paths.
                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > (SalarioMinimo * 2) Then
                            .Total = .Cap1 * (SalarioMinimo * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Antiguedad = mTRABAJADOR.Antiguedad
                    If Antiguedad - Decimal.Truncate(Antiguedad) > 0.5 Then
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    ' Example: with a minimum of 100, a SueldoDiario of 250 exceeds 200, so the
                    ' base is 200. With PrimaAntiguedad 12 and 5 whole years, Total is 200 × 12 ×
                    ' 5 = 12000, and Cap1 stores the 12.
                    If mTRABAJADOR.SueldoDiario > (SalarioMinimo * 2) Then
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = (SalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try

    End Function

End Class
