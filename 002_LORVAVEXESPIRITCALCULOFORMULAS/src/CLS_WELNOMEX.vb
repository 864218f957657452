' Computes the earnings concepts of one worker's payroll for a period by reading and writing
' entries of a concepts collection keyed by code strings such as "01", "DVIG" or "PGR1". Each
' concept routine fills Total, Exento and Gravado (taxable equals Total minus exempt) and usually
' adds its Total into the "PGR1" accumulator. The routines share state through that collection, so
' order matters: the day count in "DVIG" is read and extended by the salary and seventh-day
' routines. The overtime routine groups time records by week and uses three private helpers, each
' returning a four-slot array of amount, exempt part and taxable part. Exceptions are shown in a
' message box and swallowed, so a failing concept leaves its entries partly updated and later
' concepts still run.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.clsVariablesGlobales
Imports LORVAVEX.clsPROCESOS.CLS_CONSULTAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.clsDATASWF
Imports LORVAVEX.clsConsultas
Imports System.Data.OleDb
Imports Consoft_Logic.clsConsultas

Partial Public Class CLS_WELNOMEX
    Implements I_FORMULARIO


#Region "PERCEPCIONES"


    '=========================================================================================================================================
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Salary: when captured, Cap1 is a day count that also overwrites "DVIG" and is priced at
        ' SueldoDiario; otherwise Cap2 is taken as a fixed amount. When not captured, the day
        ' count comes from "DVIG", e.g. SueldoDiario 300 and DVIG 7 give Total 2100. The whole
        ' Total is taxable and added to "PGR1".
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Cap1 is written back from "DVIG", so after this call Cap1 always holds
                        ' the days that were paid.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                    End If
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    '----------------
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function
    '=========================================================================================================================================
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Seventh day: when captured, Cap1 is days priced at SueldoDiario, Cap2 or Cap3 is a fixed
        ' amount, and captured days are added to "DVIG". Here Total is not added to "PGR1".
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Captured seventh-day days are added to "DVIG" only in this branch; a
                        ' fixed amount from Cap2 or Cap3 leaves the day count as it was.
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim aux
                    aux = mCONCEPTOS.Item("DVIG").Total
                    ' The days are derived as roughly one sixth of the days already in "DVIG":
                    ' DVIG 6 gives Cap1 about 1.0 and Total about one SueldoDiario, and DVIG then
                    ' grows to about 7. "DVIG" must be filled before this call.
                    .Cap1 = (aux) * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try

    End Function
    '=========================================================================================================================================
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Paternity leave: a captured Cap1 is taken as an amount, not days; otherwise the days in
        ' "DPXP" are priced at SueldoDiario. Total is not added to "PGR1" here.
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try

    End Function


    '=========================================================================================================================================

    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Commissions: the first non-zero of Cap1, Cap2 and Cap3 becomes Total, with no check of
        ' Capturado. If all three are zero, Total keeps whatever value it already had, and that
        ' value is still added to "PGR1".
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try

    End Function
    '=========================================================================================================================================

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Extra rooms: when captured, Cap1 units are priced at the global parameter CuartosExtras
        ' and Cap2 is added as an amount, e.g. Cap1 4, CuartosExtras 50 and Cap2 10 give 210. When
        ' not captured, the existing Total is kept and still added to "PGR1".
        Try
            With mCONCEPTOS
                If .Item("04").Capturado = True Then
                    .Item("04").Total = CDbl(.Item("04").Cap1 * gPARAMS02.CuartosExtras) + CDbl(.Item("04").Cap2)
                End If
                '-------------------

                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pending days pays days worked before this period that the previous payroll did not pay.
    ''' "DPEND" is zeroed first, so it only holds a value set in this call; "05" is not zeroed and
    ''' keeps its prior Total when no branch sets it.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                 , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                 , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                 , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' The automatic count applies only when the worker received nothing last
                    ' period and the last movement code is "A" or "R". Both sides of And and Or
                    ' are evaluated, since these VB operators do not short-circuit.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" _
                                                           Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement date must fall inside the previous period's date range,
                        ' bounds included.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                           mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts whole days between the dates, e.g. a
                            ' movement on the 10th and a period starting on the 16th give 6
                            ' pending days.
                            .Item("DPEND").Total = DateDiff(Microsoft.VisualBasic.DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                        End If
                    End If
                End If
                '-------------------

                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " + ex.Message)
        End Try

    End Function
    '=========================================================================================================================================


    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                 , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                 , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                 , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Piecework: same rule as commissions, where the first non-zero of Cap1, Cap2 and Cap3
        ' wins and all zeros keep the prior Total, which is then added to "PGR1".
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                '-------------------

                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " + ex.Message)
        End Try

    End Function
    '=========================================================================================================================================

    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Job levelling: a captured Cap1 is taken as the amount; when not captured, the existing
        ' Total is kept and still added to "PGR1".
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                '-------------------

                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " + ex.Message)
        End Try

    End Function
    '=========================================================================================================================================
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Pantry concept: a captured Cap1 is the amount; otherwise the existing Total is kept and
        ' added to "PGR1" as is.
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                '-------------------

                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Overtime, holiday and rest-day pay from the time records. Totals of "10", "EX10" and "11"
    ''' are reset, but Cap1 of these and all entries of "17", "18", "EX17" and "EX18" are
    ''' accumulated with +=, so they keep any value they held before the call.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time records nothing is touched, not even the totals reset below.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try

            With mCONCEPTOS
                '=======================================================
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                ' First pass: consecutive records with the same Semana are merged into one object
                ' keyed by the week number as text. A new object is made only when the week
                ' changes from the previous record, so the records should arrive ordered by week.
                Dim mTOTALESportiempo As New CLS_TIEMPoEXTRA_COLLECTION
                Dim mTEMP As CLS_TIEMPoEXTRA
                ' SemActual starts at 0, so a first record whose Semana is 0 takes the lookup
                ' branch before anything has been added to the collection.
                Dim SemActual As Integer
                For Each mCONCEPTOSEXTRA As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    If mCONCEPTOSEXTRA.Semana <> SemActual Then
                        mTEMP = New CLS_TIEMPoEXTRA
                        mTEMP.ClaveConcepto = CStr(mCONCEPTOSEXTRA.Semana)
                    Else
                        mTEMP = mTOTALESportiempo.Item(CStr(mCONCEPTOSEXTRA.Semana))
                    End If

                    With mTEMP
                        .DescansoActuales += mCONCEPTOSEXTRA.DescansoActuales
                        .DescansoAnteriores += mCONCEPTOSEXTRA.DescansoAnteriores
                        .DescansoTotal += mCONCEPTOSEXTRA.DescansoTotal
                        .FestivoActual += mCONCEPTOSEXTRA.FestivoActual
                        .FestivoAnteriores += mCONCEPTOSEXTRA.FestivoAnteriores
                        .FestivoTotal += mCONCEPTOSEXTRA.FestivoTotal
                        .HorasExtraActuales += mCONCEPTOSEXTRA.HorasExtraActuales
                        .HorasExtraAnteriores += mCONCEPTOSEXTRA.HorasExtraAnteriores
                        .HorasExtraTotales += mCONCEPTOSEXTRA.HorasExtraTotales
                    End With

                    ' Period key and week are copied from the latest record of the group,
                    ' overwriting earlier values.
                    mTEMP.ClavePeriodo = mCONCEPTOSEXTRA.ClavePeriodo
                    mTEMP.Semana = mCONCEPTOSEXTRA.Semana
                    ' The object is added to the collection only on the first record of a week;
                    ' later records of that week update the same instance found by key.
                    If mCONCEPTOSEXTRA.Semana <> SemActual Then
                        mTOTALESportiempo.Add(mTEMP)
                    End If
                    SemActual = mCONCEPTOSEXTRA.Semana
                Next

                '==============================================
                Dim aDOBLES() As Double, aTRIPLES() As Double, aFESTIVOS() As Double, aDESCANSOS() As Double
                Dim DiasTrabajados As Integer
                Dim FactorLaborado As Double
                ' Second pass: for each week, up to 9 hours of HorasExtraActuales are paid double
                ' and the rest triple, e.g. 12 hours give 9 double and 3 triple hours.
                For Each mTIEMPoENTRA As CLS_TIEMPoEXTRA In mTOTALESportiempo
                    DiasTrabajados = 9
                    ' FactorLaborado is 1 and is passed as the exemption count, so each week's
                    ' exemption cap is five minimum wages.
                    FactorLaborado = 1
                    mTIEMPoENTRA.HorasExtraDobles += IIf(mTIEMPoENTRA.HorasExtraActuales >= 9, 9, mTIEMPoENTRA.HorasExtraActuales)
                    mTIEMPoENTRA.HorasExtraTriples += IIf(mTIEMPoENTRA.HorasExtraActuales >= 9, mTIEMPoENTRA.HorasExtraActuales - 9, 0)

                    If Not mTEMP.IsSemanaTrunca Then
                        ' Each helper returns slot 0 as the amount, slot 1 as the exempt part and
                        ' slot 2 as the taxable part. Only the taxable part goes to "PGR1", while
                        ' the exempt part goes to both the "EX" entry and the concept's Exento.
                        aDOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTIEMPoENTRA.HorasExtraDobles, 0, CInt(FactorLaborado))

                        .Item("10").Cap1 += mTIEMPoENTRA.HorasExtraDobles
                        .Item("10").Total += aDOBLES(0)
                        .Item("EX10").Total += aDOBLES(1)
                        .Item("PGR1").Total += aDOBLES(2)
                        .Item("10").Exento += aDOBLES(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        ' Triple hours carry no exemption: their whole amount is counted as
                        ' taxable in "PGR1", and Exento of "11" is forced to 0 each week.
                        aTRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTIEMPoENTRA.HorasExtraTriples)
                        .Item("11").Cap1 += mTIEMPoENTRA.HorasExtraTriples
                        .Item("11").Total += aTRIPLES(0)
                        .Item("PGR1").Total += aTRIPLES(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        ' Holidays and rest days use the same amount, exempt and taxable split and
                        ' accumulate into "17"/"EX17" and "18"/"EX18".
                        aFESTIVOS = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTIEMPoENTRA.FestivoActual, 0, FactorLaborado)
                        .Item("17").Cap1 += mTIEMPoENTRA.FestivoActual
                        .Item("17").Total += aFESTIVOS(0)
                        .Item("EX17").Total += aFESTIVOS(1)
                        .Item("PGR1").Total += aFESTIVOS(2)
                        .Item("17").Exento += aFESTIVOS(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        aDESCANSOS = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTIEMPoENTRA.DescansoActuales, 0, FactorLaborado)
                        .Item("18").Cap1 += mTIEMPoENTRA.DescansoActuales
                        .Item("18").Total += aDESCANSOS(0)
                        .Item("EX18").Total += aDESCANSOS(1)
                        .Item("PGR1").Total += aDESCANSOS(2)
                        .Item("18").Exento += aDESCANSOS(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                Next
                ' After all weeks, the exempt parts of double hours, holidays and rest days are
                ' added once to the overall "EXEN" total.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple-hour pay is SueldoDiario divided by 8 hours, times 3 and times Horas, e.g. 400 per
    ''' day and 3 hours give 450. Slot 2 repeats the amount as fully taxable and slot 1 stays 0. For
    ''' zero or negative hours all slots stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal Horas As Double) As Double()
        ' Dim with upper bound 3 creates four slots (0 to 3); only slots 0 to 2 are used by the
        ' callers.
        Dim AUXARRAY(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    AUXARRAY(0) = .SueldoDiario / 8 * 3 * Horas
                    AUXARRAY(2) = AUXARRAY(0)
                    AUXARRAY(2) = AUXARRAY(0)
                End If
            End With
            Return AUXARRAY
        Catch ex As Exception
            ' After an exception the function falls through and returns Nothing, so a caller
            ' indexing the result raises its own exception.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double-hour pay is SueldoDiario divided by 8, times 2 and times Horas. The exempt share is
    ''' the whole amount when the daily wage is at most the minimum wage, otherwise half the amount,
    ''' limited to a cap of five minimum wages times nExentos.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Horas As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer) As Double()
        Dim AUXARRAY(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' The minimum wage is read for this worker and period from GetSalarioMinimo_.
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim DoscientoXsalario As Double = SalMin * 5 * nExentos
                    AUXARRAY(0) = .SueldoDiario / 8 * 2 * Horas
                    ' At or below the minimum wage everything is exempt and slot 2 stays 0.
                    If .SueldoDiario <= SalMin Then
                        AUXARRAY(1) = AUXARRAY(0)
                    ElseIf AUXARRAY(0) / 2 <= DoscientoXsalario Then
                        AUXARRAY(1) = (AUXARRAY(0) / 2)
                        AUXARRAY(2) = (AUXARRAY(0) / 2)
                    Else
                        AUXARRAY(1) = DoscientoXsalario
                        AUXARRAY(2) = AUXARRAY(0) - DoscientoXsalario
                    End If
                End If
            End With
            Return AUXARRAY
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day work is paid as SueldoDiario times 2 times Dias, with the same exemption rule as
    ''' double hours: all exempt at or below the minimum wage, otherwise half up to five minimum
    ''' wages times nExentos. For example, 300 per day and 1 day give 600, split 300 exempt and 300
    ''' taxable when the cap allows it.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double) As Double()
        Dim AUXARRAY(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim DoscientoXsalario As Double = SalMin * 5 * nExentos
                    AUXARRAY(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalMin Then
                        AUXARRAY(1) = AUXARRAY(0)
                    ElseIf AUXARRAY(0) / 2 <= DoscientoXsalario Then
                        AUXARRAY(1) = (AUXARRAY(0) / 2)
                        AUXARRAY(2) = (AUXARRAY(0) / 2)
                    Else
                        AUXARRAY(1) = DoscientoXsalario
                        AUXARRAY(2) = AUXARRAY(0) - DoscientoXsalario
                    End If
                End If
            End With
            Return AUXARRAY
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Holiday work is paid as SueldoDiario times 2 times Dias. The nExentos argument is ignored
    ''' and recomputed from the days themselves, so the exemption cap grows with each started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal Dias As Double, _
                                  ByVal MontoAnterior As Double, _
                                  ByVal nExentos As Double) As Double()
        Dim AUXARRAY(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Partial days round up: 2.5 days give 3 exempt units and a cap of fifteen
                    ' minimum wages, while exactly 2 days give 2 units.
                    nExentos = IIf(Dias - CDbl(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    Dim DoscientoXsalario As Double = SalMin * 5 * nExentos
                    AUXARRAY(0) = .SueldoDiario * 2 * Dias
                    ' Same three-way split as the other helpers: all exempt at or below the
                    ' minimum wage, half when it fits under the cap, otherwise the cap exempt and
                    ' the rest taxable.
                    If .SueldoDiario <= SalMin Then
                        AUXARRAY(1) = AUXARRAY(0)
                    ElseIf AUXARRAY(0) / 2 <= DoscientoXsalario Then
                        AUXARRAY(1) = (AUXARRAY(0) / 2)
                        AUXARRAY(2) = (AUXARRAY(0) / 2)
                    Else
                        AUXARRAY(1) = DoscientoXsalario
                        AUXARRAY(2) = AUXARRAY(0) - DoscientoXsalario
                    End If
                End If
            End With
            Return AUXARRAY
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    '=========================================================================================================================================
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  )
        ' Salary advance: Cap1 days priced at SueldoDiario, plus Cap2 as an amount, e.g. 2 days at
        ' 300 plus 100 give 700.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario

                    End If
                    ' Total is replaced only when Cap1 is non-zero; otherwise Cap2 is added to
                    ' whatever Total already held.
                    .Item("12").Total += .Item("12").Cap2
                    '-------------------

                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try
    End Function

    '=========================================================================================================================================

    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                      )
        ' Bonuses are always recomputed as Cap1 days at SueldoDiario plus Cap2, e.g. 2 days at 300
        ' plus 100 give 700, fully taxable and added to "PGR1".
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario + .Item("13").Cap2


                    '-------------------
                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " + ex.Message)
        End Try
    End Function

    '=========================================================================================================================================

    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                      )
        ' Special bonus: the first non-zero of Cap1, Cap2 and Cap3 becomes Total. If all three are
        ' zero, the prior Total is kept and still added to "PGR1".
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                '-------------------
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " + ex.Message)
        End Try
    End Function


#End Region
End Class
