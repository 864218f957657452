' Works out amounts for concepts kept in a code-keyed concept collection, mostly from the worker's
' daily pay multiplied by days or hours, or from values typed into a concept's Cap1, Cap2 or Cap3
' when it is flagged Capturado. The methods share state only through that collection: p_01 writes
' the DVIG day count that p_02 then reads and adds to, and many methods add their result to the
' PGR1 running total. p_10 splits overtime into double hours, triple hours, holiday days and rest
' days, and these share one exempt cap in that order. Each part is split into Exento and Gravado.
' Errors are shown in a MessageBox and are not rethrown.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES


Partial Public Class CLS_SOLVER
    Implements I_FORMULARIO


#Region "P_01_SUELDO"
    ''' <summary>
    ''' Sets concept 01 from either a captured day count or the DVIG day total. A captured Cap1 also
    ''' becomes DVIG, so p_02, which must run afterwards, works from those days.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01").Capturado Then
                    ' Cap1 is treated as days and priced at SueldoDiario. Cap2 is only used when
                    ' Cap1 is zero, and it is taken as a ready-made amount.
                    If .Item("01").Cap1 <> 0 Then
                        .Item("DVIG").Total = .Item("01").Cap1
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                Else
                    ' When nothing was captured, DVIG is the day count. For example, SueldoDiario
                    ' 300 and DVIG 15 give Cap1 15 and Total 4500.
                    .Item("01").Cap1 = .Item("DVIG").Total
                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                End If
                ' With Exento fixed at zero, the whole amount is Gravado.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                '*************** ACUMULADOS
                .Item("PGR1").Total += .Item("01").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_02_SeptimoDia"
    ''' <summary>
    ''' Reads DVIG as left by p_01, so it must run after p_01. It then adds its own days to DVIG, so
    ''' anything that reads DVIG later sees the larger count.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim x As Object


        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                        ' The captured Cap1 days are added to DVIG here, just as the computed days
                        ' are in the other branch.
                        mCONCEPTOS("DVIG").Total += .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' x holds the day count so that it can be scaled by the constant below.
                    x = mCONCEPTOS("DVIG").Total
                    ' The constant is about one sixth. For example, DVIG 6 gives Cap1 of about
                    ' 1.0000000000000004, which at SueldoDiario 300 is a Total of about 300, and
                    ' DVIG rises to about 7.
                    .Cap1 = x * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("DVIG").Total += .Cap1
                End If

                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function
#End Region

#Region "P_02P_PermisoPaternidad"
    ''' <summary>
    ''' Prices concept 02P either from a captured Cap1 amount or from the DPXP day total times daily
    ''' pay.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' DPXP must already hold its day count. For example, 3 days at 300 gives Cap1
                    ' 3 and Total 900.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_03_Comisiones"
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as Total, whatever the Capturado flag is. If
    ''' all three are zero, Total keeps the value it had on entry, and that value is still added to
    ''' PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                '*************** ACUMULADOS
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)

        End Try
    End Function
#End Region

#Region "P_04_CuartosExtras"
    ''' <summary>
    ''' Adds to concept 04 only when it is captured. Otherwise Total is left as it was and is still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Cap1 is a count priced at the CuartosExtras factor in gPARAMS02. For
                        ' example, Cap1 2 with a factor of 50 and Cap2 10 gives 2 × 50 + 10 = 110.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    ' Cap2 is added whether or not Cap1 was priced, so when Cap1 is zero it is
                    ' added onto whatever Total already held.
                    .Item("04").Total += .Item("04").Cap2
                End If
                '*************** ACUMULADOS
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)

        End Try
    End Function
#End Region

#Region "P_05_DiasPendientes"
    ''' <summary>
    ''' Works out the pending days (DPEND) and prices them as concept 05 at SueldoDiario, either
    ''' from a captured count or from the worker's last movement in the previous period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND with Cap1 zero leaves both DPEND and 05 as they were.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Days are only derived when the previous period had no PercPeriodoAnt and the
                    ' last movement code is A or R. Because VB's And evaluates both sides, CDbl
                    ' and both CStr calls run every time, and any conversion error ends up in the
                    ' Catch.
                    If CDbl(mTRABAJADOR.PercPeriodoAnt) = 0 And (CStr(mTRABAJADOR.UltimoMovimiento) = "A" Or CStr(mTRABAJADOR.UltimoMovimiento) = "R") Then

                        ' Both ends of the previous period are inclusive. When the movement falls
                        ' outside them, 05 keeps its value on entry.
                        If CDate(mTRABAJADOR.FechaUltimoMov) >= CDate(mTRABAJADOR.FechaInicialPeriodoAnt) And CDate(mTRABAJADOR.FechaUltimoMov) <= CDate(mTRABAJADOR.FechaFinalPeriodoAnt) Then
                            ' DateDiff gives whole days from the movement up to the start of the
                            ' current period. For example, a movement six days before FechaInicial
                            ' gives DPEND 6.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, CDate(mTRABAJADOR.FechaUltimoMov), mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                '*************** ACUMULADOS
                .Item("PGR1").Total += .Item("05").Total
                '****************
                .Item("05").Exento = 0
                ' Gravado is all of Total because Exento is zero.
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)

        End Try
    End Function
#End Region

#Region "P_06_Destajos"
    ''' <summary>
    ''' Like p_03, takes the first nonzero capture of concept 06 as Total and leaves Total unchanged
    ''' when all three are zero.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                '*************** ACUMULADOS
                .Item("PGR1").Total += .Item("06").Total
                '****************
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)

        End Try
    End Function
#End Region

#Region "P_07_NivelacionPuesto"
    ''' <summary>
    ''' When captured, Cap1 is the amount. When not, the existing Total is kept and added to PGR1.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                '*************** ACUMULADOS
                .Item("PGR1").Total += .Item("07").Total
                '****************
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Follows the same rule as p_07, for concept 08.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                '*************** ACUMULADOS
                .Item("PGR1").Total += .Item("08").Total
                '****************
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function
    '*************** 10. HoraExtra ' 11. HoraExtraTriple
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' tHorasExtra collects the per-record hours and days into one set of sums. These sums then
        ' pick how many hours are double (up to kExentos) and how many are triple, and feed the
        ' holiday and rest-day calculations. Each call to the SUB_ helpers returns its amount in
        ' slot 0, its exempt part in slot 1 and its taxable part in slot 2.
        Dim tHorasExtra As CLS_TIEMPoEXTRA
        Dim ThExten, THtriExento, TFesExento, TDesExento As Double
        Dim A01(), A02(), A03() As Double
        Dim HrE As CLS_TIEMPoEXTRA
        Dim InicialE, InicialT, InicialF, InicialD As Double
        Dim NumExentos As Double
        Dim kExentos As Integer
        Dim PrimerRegistro As Boolean = True
        ' A missing collection exits before any total is reset, so 10, 11, EX10 and BIMS keep the
        ' values they held.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            '1 *************** Calculos
            With mCONCEPTOS
                ' Only these four totals are reset here. Cap1 of 10, 17 and 18, Exento and the
                ' EX17/EX18 totals are added to with +=, so they build on whatever they held on entry.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0
            End With
            tHorasExtra = New CLS_TIEMPoEXTRA
            For Each HrE In mCONCEPTOSHrs
                With tHorasExtra
                    .DescansoActuales += HrE.DescansoActuales
                    .DescansoAnteriores += HrE.DescansoAnteriores
                    .DescansoTotal += HrE.DescansoTotal
                    .FestivoActual += HrE.FestivoActual
                    .FestivoAnteriores += HrE.FestivoAnteriores
                    .FestivoTotal += HrE.FestivoTotal
                    .HorasExtraActuales += HrE.HorasExtraActuales
                    .HorasExtraAnteriores += HrE.HorasExtraAnteriores
                    .HorasExtraTotales += HrE.HorasExtraTotales
                    ' Only the last record's ClavePeriodo is kept.
                    .ClavePeriodo = HrE.ClavePeriodo
                    ' Total is borrowed as a counter here. It goes up each time a record's
                    ' week differs from the week before it, and the first record is not
                    ' counted. It is reset to 0 right after it
                    ' sets NumExentos.
                    .Total += IIf(PrimerRegistro OrElse .Semana = HrE.Semana, 0, 1)
                    .Semana = HrE.Semana
                    PrimerRegistro = False
                End With
            Next
            ThExten = 0
            ' Hours up to 18 are paid as double and the rest as triple. For example, 20 hours give
            ' 18 double and 2 triple.
            kExentos = 18
            ' NumExentos multiplies the exempt cap in the helpers. It is 2 when the records span
            ' more than one week and otherwise 1.
            NumExentos = IIf(tHorasExtra.Total > 0, 2, 1)
            tHorasExtra.Total = 0
            ' A full week is priced from the Actuales sums, while a truncated week (the Else
            ' branch) is priced from the Anteriores sums.
            If Not tHorasExtra.IsSemanaTrunca Then
                If tHorasExtra.HorasExtraActuales > kExentos Then
                    InicialE = kExentos
                    ' MontoAnterior of 0 leaves the whole exempt cap free for the double hours.
                    A01 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, InicialE, 0, NumExentos)
                    With mCONCEPTOS
                        .Item("10").Cap1 += InicialE
                        .Item("10").Total += A01(0)
                        .Item("EX10").Total += A01(1)
                        .Item("PGR1").Total += A01(2)

                        .Item("10").Exento += A01(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End With
                    InicialT = tHorasExtra.HorasExtraActuales - kExentos
                    ' A captured 11.Cap1 replaces the computed triple hours.
                    If mCONCEPTOS.Item("11").Cap1 <> 0 Then InicialT = mCONCEPTOS.Item("11").Cap1
                    A02 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, InicialT)
                    With mCONCEPTOS
                        .Item("11").Cap1 = InicialT
                        .Item("11").Total += A02(0)
                        .Item("PGR1").Total += A02(2)

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End With

                Else
                    ' All hours are double here, and triple hours are priced only when 11.Cap1 was
                    ' captured.
                    InicialE = tHorasExtra.HorasExtraActuales
                    A01 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, InicialE, 0, NumExentos)
                    With mCONCEPTOS
                        .Item("10").Cap1 += InicialE
                        .Item("10").Total += A01(0)
                        .Item("EX10").Total += A01(1)
                        .Item("PGR1").Total += A01(2)

                        .Item("10").Exento += A01(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End With
                    If mCONCEPTOS.Item("11").Cap1 <> 0 Then
                        InicialT = mCONCEPTOS.Item("11").Cap1
                        A02 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, InicialT)
                        With mCONCEPTOS
                            .Item("11").Cap1 = InicialT
                            .Item("11").Total += A02(0)
                            .Item("PGR1").Total += A02(2)


                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End With
                    End If
                End If

                ' A captured Cap2 replaces the holiday Total, but the exempt part is still worked
                ' out from FestivoActual days. Its cap is lowered by the exempt part the double
                ' hours already used, A01(1).
                If mCONCEPTOS.Item("17").Cap2 <> 0 Then
                    InicialF = tHorasExtra.FestivoActual
                    A03 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, InicialF, A01(1), NumExentos)
                    With mCONCEPTOS
                        .Item("17").Total = .Item("17").Cap2

                        .Item("EX17").Total += A03(1)
                        .Item("PGR1").Total += A03(2)

                        .Item("17").Exento += A03(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                Else
                    InicialF = tHorasExtra.FestivoActual
                    A03 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, InicialF, A01(1), NumExentos)
                    With mCONCEPTOS

                        .Item("17").Cap1 += InicialF
                        .Item("17").Total += A03(0)

                        .Item("EX17").Total += A03(1)
                        .Item("PGR1").Total += A03(2)

                        .Item("17").Exento += A03(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                End If

                InicialD = tHorasExtra.DescansoActuales
                ' The rest-day cap is lowered by the exempt parts of both the doubles and the
                ' holidays. For example, with a cap of 1000, double hours that used 600 and a
                ' holiday that used 400, the rest days get a cap of 0, so all of their amount is
                ' taxable.
                A03 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, InicialD, A01(1) + A03(1), NumExentos)
                With mCONCEPTOS
                    .Item("18").Cap1 += InicialD
                    .Item("18").Total += A03(0)

                    .Item("EX18").Total += A03(1)
                    .Item("PGR1").Total += A03(2)

                    .Item("18").Exento += A03(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With

            Else
                ' In a truncated week the Anteriores sums are used, and each helper is called
                ' twice, with only the second result posted.
                If tHorasExtra.HorasExtraAnteriores > kExentos Then
                    InicialE = kExentos
                    A01 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, InicialE, 0, NumExentos)
                    ThExten = A01(0)
                    TFesExento = A01(1)
                    TDesExento = A01(2)
                    ' The second call's cap is lowered by the first call's exempt part. With
                    ' Minimo 200, NumExentos 1, SueldoDiario 400 and 18 hours, the amount is 1800.
                    ' The first call finds 900 exempt, the second has a cap of 1000 − 900 = 100,
                    ' so 100 exempt and 1700 taxable are posted.
                    A01 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, InicialE, TFesExento, NumExentos)

                    With mCONCEPTOS
                        .Item("10").Cap1 += InicialE
                        .Item("10").Total += A01(0)
                        .Item("EX10").Total += A01(1)
                        .Item("PGR1").Total += A01(2)

                        .Item("10").Exento += A01(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End With

                    ' Here a captured 11.Cap1 does not replace the computed triple hours.
                    InicialT = tHorasExtra.HorasExtraAnteriores - kExentos
                    A02 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, InicialT)
                    ThExten = A02(0)
                    THtriExento = A02(1)
                    TFesExento = A02(2)
                    With mCONCEPTOS
                        .Item("11").Cap1 = InicialT
                        .Item("11").Total += A02(0)
                        .Item("PGR1").Total += A02(2)

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End With

                Else


                    ' Hours at or under kExentos are all priced as double, and no triple hours are
                    ' computed in this case.
                    InicialE = tHorasExtra.HorasExtraAnteriores
                    A01 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, InicialE, 0, NumExentos)
                    ThExten = A01(0)
                    TFesExento = A01(1)
                    TDesExento = A01(2)
                    A01 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, InicialE, TFesExento, NumExentos)
                    With mCONCEPTOS
                        .Item("10").Cap1 += InicialE
                        .Item("10").Total += A01(0)
                        .Item("EX10").Total += A01(1)
                        .Item("PGR1").Total += A01(2)

                        .Item("10").Exento += A01(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End With

                End If

                ' With a captured Cap2, SUB_FESTIVO_ is not called, so A03 is still Nothing in
                ' this branch.
                If mCONCEPTOS.Item("17").Cap2 <> 0 Then
                    mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap2
                Else
                    InicialF = tHorasExtra.FestivoAnteriores
                    A03 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, InicialF, A01(1), NumExentos)
                    ThExten = A03(0)
                    TFesExento = A03(1)
                    TDesExento = A03(2)

                    ' The second call's MontoAnterior is ThExten, which is the holiday amount
                    ' (slot 0) from the first call.
                    A03 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, InicialF, ThExten, NumExentos)

                    With mCONCEPTOS
                        .Item("17").Cap1 += InicialF
                        .Item("17").Total += A03(0)

                        .Item("EX17").Total += A03(1)
                        .Item("PGR1").Total += A03(2)

                        .Item("17").Exento += A03(1)
                    End With

                End If
                ' Gravado is set after both branches. In the Cap2 branch, Exento is whatever it
                ' held on entry.
                mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                InicialD = tHorasExtra.DescansoAnteriores
                ' The If guard covers the Cap2 branch above, where A03 was never assigned.
                A03 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, InicialD, A01(1) + If(A03 Is Nothing, 0, A03(1)), NumExentos)
                ThExten = A03(0)
                TFesExento = A03(1)
                TDesExento = A03(2)

                ' As with holidays, the second call's MontoAnterior is the first call's amount,
                ' ThExten, and only this second result is posted.
                A03 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, InicialD, ThExten, NumExentos)
                With mCONCEPTOS
                    .Item("18").Cap1 += InicialD
                    .Item("18").Total += A03(0)

                    .Item("EX18").Total += A03(1)
                    .Item("PGR1").Total += A03(2)

                    .Item("18").Exento += A03(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End If
            '*************** EXENTOS
            With mCONCEPTOS
                ' EXEN accumulates the three exempt totals, so calling this method again adds them
                ' a second time.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
            '****************
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
#Region "UBS_01"
    ''' <summary>
    ''' Prices triple hours at three times the hourly rate, with the hourly rate being SueldoDiario
    ''' / 8. The result is fully taxable: slot 2 copies slot 0 and slot 1 stays zero. Zero or
    ''' negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim pMontoFinal(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then

                    ' For example, SueldoDiario 400 and 2 hours give 50 × 3 × 2 = 300.
                    pMontoFinal(0) = (.SueldoDiario / 8) * 3 * Horas
                    pMontoFinal(2) = pMontoFinal(0)
                    pMontoFinal(2) = pMontoFinal(0)
                End If

            End With
            ' The array has four slots (0 to 3), and slot 3 is never set.
            Return pMontoFinal
        Catch ex As Exception
            ' After the message the function returns Nothing, so the caller's indexing of the
            ' result throws into the caller's own Catch.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function
#End Region
#Region "UBS_02"
    ''' <summary>
    ''' Prices double hours and splits them into exempt and taxable parts against a cap of Minimo ×
    ''' 5 × nExentos, less the exempt amount MontoAnterior that was already used. Zero or negative
    ''' hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()

        Dim pMontoFinal(3) As Double
        Dim Minimo, Exento As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Math.Max keeps the cap from going negative once MontoAnterior exceeds it.
                    Exento = Math.Max(0, Minimo * 5 * nExentos - MontoAnterior)

                    ' The amount is twice the hourly rate, SueldoDiario / 8. For example, 400 and
                    ' 10 hours give 1000.
                    pMontoFinal(0) = (.SueldoDiario / 8) * 2 * Horas

                    ' At or under the minimum the whole amount is exempt and the cap is not
                    ' applied.
                    If .SueldoDiario <= Minimo Then  '**************** SI EL SUELDO DIARIO ES IGUAL O MENOR AL MINIMO
                        pMontoFinal(1) = pMontoFinal(0)
                    Else
                        ' Otherwise half is exempt up to the cap. With Minimo 200 and nExentos 2
                        ' the cap is 2000, so 1000 splits into 500 exempt and 500 taxable. With a
                        ' cap of 300 it splits into 300 and 700.
                        If pMontoFinal(0) / 2 <= Exento Then

                            pMontoFinal(1) = pMontoFinal(0) / 2
                            pMontoFinal(2) = pMontoFinal(0) / 2

                        Else
                            pMontoFinal(1) = Exento
                            pMontoFinal(2) = pMontoFinal(0) - Exento
                        End If

                    End If
                End If

            End With
            Return pMontoFinal
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function
#End Region
#Region "UBS_03"
    ''' <summary>
    ''' Uses the same exempt split as SUB_HORAS_EXTRAS_DOBLES_P_, but prices whole days at twice
    ''' SueldoDiario rather than hours. Zero or negative days return all zeros.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()

        Dim pMontoFinal(3) As Double
        Dim Minimo, Exento As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Exento = Math.Max(0, Minimo * 5 * nExentos - MontoAnterior)

                    ' For example, SueldoDiario 400 and 1.5 days give 1200, and when SueldoDiario
                    ' is above the minimum the split then tests 600 against the cap.
                    pMontoFinal(0) = (.SueldoDiario) * 2 * Dias    '********* ESPECIAL
                    If .SueldoDiario <= Minimo Then  '**************** SI EL SUELDO DIARIO ES IGUAL O MENOR AL MINIMO
                        pMontoFinal(1) = pMontoFinal(0)
                    Else
                        If pMontoFinal(0) / 2 <= Exento Then

                            pMontoFinal(1) = pMontoFinal(0) / 2
                            pMontoFinal(2) = pMontoFinal(0) / 2

                        Else
                            pMontoFinal(1) = Exento
                            pMontoFinal(2) = pMontoFinal(0) - Exento
                        End If

                    End If
                End If

            End With
            Return pMontoFinal
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try


    End Function
#End Region
#Region "UBS_04"
    ''' <summary>
    ''' Prices days at twice SueldoDiario, but ignores the nExentos it is passed and sizes the cap
    ''' from the day count instead.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()

        Dim pMontoFinal(3) As Double
        Dim Minimo, Exento As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The day count is rounded up to a whole number, so 1.5 becomes 2 while 2
                    ' stays 2. Fix truncates toward zero, and only a positive fraction adds one.
                    nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                    ' With a minimum of 200 and 1.5 days, the cap is 200 × 5 × 2 = 2000, less MontoAnterior.
                    Exento = Math.Max(0, Minimo * 5 * nExentos - MontoAnterior)

                    ' For example, SueldoDiario 400 and 1.5 days give 1200.
                    pMontoFinal(0) = (.SueldoDiario) * 2 * Dias    '********* ESPECIAL
                    If .SueldoDiario <= Minimo Then  '**************** SI EL SUELDO DIARIO ES IGUAL O MENOR AL MINIMO
                        pMontoFinal(1) = pMontoFinal(0)
                    Else
                        If pMontoFinal(0) / 2 <= Exento Then

                            pMontoFinal(1) = pMontoFinal(0) / 2
                            pMontoFinal(2) = pMontoFinal(0) / 2

                        Else
                            pMontoFinal(1) = Exento
                            pMontoFinal(2) = pMontoFinal(0) - Exento
                        End If

                    End If
                End If

            End With
            ' On success the four-slot array is returned. When an exception is caught, the
            ' function returns Nothing.
            Return pMontoFinal
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try


    End Function
#End Region
End Class
