' Computes one worker's payroll for one period by writing Total, Exento and Gravado into a keyed
' collection of concepts. The p_ methods produce earnings, the d_ methods deductions and tax, and
' the c_ methods day counts, sums, net pay and employer provisions. When a concept is captured,
' most methods take the first nonzero of Cap1, Cap2 and Cap3; otherwise they apply a formula over
' the worker, the period, gPARAMS02 and lookup tables. ProcesarCalculoNomina fixes the order,
' because later steps read totals that earlier steps write; the aguinaldo, PTU and special-period
' entry points run shorter subsets. Each method catches its own exceptions and shows a message
' box, so later steps continue with whatever a failed step left.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.MINETRA.LOGIC

''' <summary>
''' Implements I_FORMULARIO through the Procesar* subs at the end. Several formulas are Overridable,
''' so a derived class can replace one concept's rule while the call order stays fixed in
''' ProcesarCalculoNomina. The class declares no fields: all state lives in the concept collections
''' passed in and in global tables and parameters.
''' </summary>
Public Class CLS_HYATTrm
    Implements I_FORMULARIO

    ''' <summary>
    ''' Base salary, concept 01. Captured: Cap1 is a day count priced at SueldoDiario, and it also
    ''' replaces DVIG's days so later day-based steps see it; Cap2 is a fixed amount; otherwise
    ''' zero. Not captured: DVIG's days, already set by c_DVIG_DIAS_TRABAJADOR_, are priced, split
    ''' at the salary change when the worker had a movement in the period. The whole amount is
    ''' taxable and is added to the running PGR1.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim SueldoAnt, SueldoActual As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("01").Capturado Then
                            If .Item("01").Cap1 <> 0 Then
                                ' Overwriting DVIG here matters because d_51_ISPT_, d_52_IMSS_,
                                ' d_65_CREDITO_INFONAVIT_ and the provisions later read DVIG as
                                ' the days worked.
                                .Item("DVIG").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else
                            ' Cap1 records the days used, so the captured-days field shows what
                            ' was paid even when the amount is computed.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) = True Then
                                ' Split pricing: DiasMovimiento days at the current SueldoDiario
                                ' and the remaining DVIG days at SalarioAnterior. Example: DVIG
                                ' 15, DiasMovimiento 5, SueldoDiario 300 and SalarioAnterior 250
                                ' give 1500 + 250 × 10 = 4000.
                                SueldoActual = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                                SueldoAnt = mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento)
                                .Item("01").Total = SueldoActual + SueldoAnt
                            Else
                                ' Without a salary movement, all DVIG days are priced at the
                                ' current daily salary: 15 days at 300 gives 4500.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                            End If
                        End If
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                        ' In ProcesarCalculoNomina this running PGR1 is only provisional:
                        ' c_PGR1_PERCEPCION_GRAVADA_ later replaces it with the sum of Gravado
                        ' over Reglamento 80 concepts.
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions, concept 03. Concepts 12, 13, 14, 16, 22, 27, 29 and 48 use the same template:
    ''' when captured, the first nonzero Cap wins and all zeros give zero; when not captured, Total
    ''' stays as it arrived. The whole amount is taxable, yet nothing is added to PGR1 here. The
    ''' amount reaches the taxable base only through c_PGR1_PERCEPCION_GRAVADA_, and only if the
    ''' concept's Reglamento is 80.
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("03")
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
                ' Exento is set to zero on every path, including the uncaptured one, so Gravado
                ' always ends equal to the current Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 04, computed only for PTU periods. In any other period Total is forced to zero and
    ''' Exento and Gravado are left untouched. Captured values follow the usual Cap precedence. When
    ''' not captured, the amount is driven by concept 31's Cap1 and prices a day count at
    ''' SueldoDiario.
    ''' </summary>
    Public Function p_04_CLAUSULA_26_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("04")
                Dim Porcentaje As Double
                ' The reset happens before the PTU check, so a non-PTU run never carries an old
                ' amount.
                .Total = 0
                If mPERIODO.IsPtu Then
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
                        If mPERIODO.IsPtu Then
                            If mCONCEPTOS.Item("31").Cap1 <> 0 Then
                                ' The day count is 10/365 per unit of concept 31's Cap1, capped at
                                ' 10. Example: Cap1 200 gives 5.48 days; Cap1 400 would give
                                ' 10.96, which is cut to 10. The result also overwrites DVIG, so
                                ' day-based steps that run after this in the same call see the
                                ' fractional day count.
                                Porcentaje = 10 / 365
                                .Cap1 = mCONCEPTOS.Item("31").Cap1
                                Porcentaje = IIf(Porcentaje * .Cap1 > 10, 10, Porcentaje * .Cap1)
                                mCONCEPTOS.Item("DVIG").Total = Porcentaje
                                ' With SueldoDiario 300, the 5.48-day example pays about 1643.84.
                                .Total = Porcentaje * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                    ' This is an assignment, not an addition: PGR1 is replaced by this concept's
                    ' Total, discarding anything accumulated before. ProcesarCalculoPTU calls this
                    ' first and never calls c_PGR1_PERCEPCION_GRAVADA_, so in that run this value
                    ' is the taxable base.
                    mCONCEPTOS.Item("PGR1").Total = .Total
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_04_CLAUSULA_26_CC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 04A uses the captured Cap precedence. Total is reset first, so an uncaptured run
    ''' yields zero. Unlike 04 it runs in every period, and it adds to the running PGR1 instead of
    ''' replacing it.
    ''' </summary>
    Public Function p_04A_CLAUSULA_26_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("04A")
                .Total = 0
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

                End If
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_04A_CLAUSULA_26_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days, held in concepts DPEND (days) and 05 (amount). A captured DPEND.Cap1 is taken
    ''' as the days. When not captured, days are counted from the worker's last movement to the
    ''' period start. That happens only when the worker had no earnings last period and the last
    ''' movement is 'A' or 'R', dated inside the previous period. Either way 05 = days ×
    ''' SueldoDiario.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND with Cap1 zero computes nothing, leaving 05's earlier Total
                    ' to be added to PGR1 below.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts whole days, as Day does. Example: a
                            ' movement on the 10th and a period starting on the 16th of the same
                            ' month give 6 pending days; at SueldoDiario 300, 05 = 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' This runs on every path, so when neither branch computed an amount the existing
                ' 05 Total is still added to PGR1.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 06 has no Capturado test, so any nonzero Cap1, Cap2 or Cap3 sets Total directly;
    ''' with all three zero, Total keeps its prior value. The amount is fully taxable and added to
    ''' the running PGR1. Concept 07 below follows the identical rule.
    ''' </summary>
    Public Function p_06_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_06_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 07 follows the same rule as 06: the first nonzero Cap regardless of Capturado, fully
    ''' taxable, added to PGR1.
    ''' </summary>
    Public Function p_07_PREST_ACUERDO_ART5_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("07").Cap1 <> 0 Then
                    .Item("07").Total = .Item("07").Cap1
                ElseIf .Item("07").Cap2 <> 0 Then
                    .Item("07").Total = .Item("07").Cap2
                ElseIf .Item("07").Cap3 <> 0 Then
                    .Item("07").Total = .Item("07").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_07_PREST_ACUERDO_ART5_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime, holiday and rest-day work from time-clock records, written to concepts 10, 11, 17
    ''' and 18 with exempt mirrors EX10, EX17 and EX18. Records are first merged per week. Each
    ''' week's hours are then split into doubles (the first 9) and triples (the rest) and priced by
    ''' the SUB_ helpers, which return gross, exempt and taxable parts. Exempt parts feed EXEN and
    ''' taxable parts feed the running PGR1.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim iSemanaActual As Integer
        Dim mTiempoExtra As CLS_TIEMPoEXTRA_COLLECTION
        Dim mTiempoExtra_ As CLS_TIEMPoEXTRA
        Dim mSemana As CLS_TIEMPoEXTRA

        ' Without time records the function returns before resetting 10, EX10 and 11, so their
        ' previous totals stand.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            With mCONCEPTOS

                ' Only 10, EX10 and 11 are zeroed. Concepts 17, 18, EX17 and EX18, and every Cap1
                ' used below, are added to with +=, so their starting values carry into the
                ' result.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0

                ' Weekly merge: consecutive records with the same Semana are summed into one
                ' CLS_TIEMPoEXTRA, keyed by the week number as text. Only a change from the
                ' previous record's week starts a new accumulator, so the source must be ordered
                ' by week for all records of a week to merge. iSemanaActual starts at zero.
                mTiempoExtra = New CLS_TIEMPoEXTRA_COLLECTION

                'Iteramos las semanas para sumar dias 
                For Each mTiempoExtra_ In mCONCEPTOSHrs
                    'PRIMERO SE CONCENTRA LAS HORAS EXTRAS APORTADAS POR EL RELOJ CHECADOR EN UNA SOLA COLECCION (mTiempoExtra)

                    If mTiempoExtra_.Semana <> iSemanaActual Then
                        ' For a new week, a fresh accumulator is created whose ClaveConcepto is
                        ' the week number; that key is used later to find it again.
                        mSemana = New CLS_TIEMPoEXTRA
                        mSemana.ClaveConcepto = mTiempoExtra_.Semana.ToString
                    Else
                        ' For the same week as the previous record, the accumulator already added
                        ' under this week's key is fetched.
                        mSemana = mTiempoExtra.Item(mTiempoExtra_.Semana.ToString)
                    End If

                    With mSemana
                        ' The rest, holiday and overtime counts are each summed in their current,
                        ' previous and total variants.
                        .DescansoActuales += mTiempoExtra_.DescansoActuales
                        .DescansoAnteriores += mTiempoExtra_.DescansoAnteriores
                        .DescansoTotal += mTiempoExtra_.DescansoTotal

                        .FestivoActual += mTiempoExtra_.FestivoActual
                        .FestivoAnteriores += mTiempoExtra_.FestivoAnteriores
                        .FestivoTotal += mTiempoExtra_.FestivoTotal

                        .HorasExtraActuales += mTiempoExtra_.HorasExtraActuales
                        .HorasExtraAnteriores += mTiempoExtra_.HorasExtraAnteriores
                        .HorasExtraTotales += mTiempoExtra_.HorasExtraTotales
                    End With

                    ' The period and week come from the latest record merged into the accumulator.
                    mSemana.ClavePeriodo = mTiempoExtra_.ClavePeriodo
                    mSemana.Semana = mTiempoExtra_.Semana

                    mTiempoExtra.Add(mSemana)

                    ' The week is remembered so the next record can tell whether it continues the
                    ' same week.
                    iSemanaActual = mTiempoExtra_.Semana
                    'CAMBIO DE SEMANA
                Next

                'AHORA SE ITERAN LAS SEMANAS HALLADAS EN EL PERIODO CON LA INFORMACION YA CONCENTRADA 
                'Y POR ELLO SE LA PAGAN LAS SABANATAS AL EMPLEADO , CUANDO NORMALMENTE SE LA PAGABAN SEMANA POR SEMANA 
                Dim Factor As Double
                Dim NumeroExentos As Integer
                ' Pricing pass over the merged weeks. Each week is priced separately, so the
                ' 9-hour double limit and the exempt ceilings apply per week, not per period.
                For Each mTiempoExtra_ In mTiempoExtra
                    'SE EMPIEZA CON LAS HORAS EXTRAS 
                    NumeroExentos = 9000 / 1000
                    ' Factor 1 is passed as the nExentos multiplier of the exempt ceiling in each
                    ' helper.
                    Factor = 1

                    ' Split of the week's current hours: up to 9 go to doubles and the excess to
                    ' triples. Example: 12 hours give 9 doubles and 3 triples; 6 hours give 6 and
                    ' 0. Both amounts are added to whatever the merged record already held.
                    mTiempoExtra_.HorasExtraDobles += IIf(mTiempoExtra_.HorasExtraActuales >= 9, 9, mTiempoExtra_.HorasExtraActuales)
                    mTiempoExtra_.HorasExtraTriples += IIf(mTiempoExtra_.HorasExtraActuales >= 9, mTiempoExtra_.HorasExtraActuales - 9, 0)

                    If mSemana.IsSemanaTrunca = False Then
                        Dim arDobles() As Double
                        Dim arTriples() As Double

                        'Horas Extras Dobles y Simples Periodo Actual 

                        '---------------------------------------------------------------------------
                        'Calcular Horas Extras Dobles con los primeros 9 .
                        arDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTiempoExtra_.HorasExtraDobles, 0, Factor)

                        ' The doubles result holds (0) gross, (1) exempt and (2) taxable. Cap1
                        ' accumulates hours, Total the gross, EX10 and 10.Exento the exempt part,
                        ' and PGR1 the taxable part. Gravado is recomputed from the running totals
                        ' each week.
                        .Item("10").Cap1 += mTiempoExtra_.HorasExtraDobles
                        .Item("10").Total += arDobles(0)
                        .Item("EX10").Total += arDobles(1)
                        .Item("PGR1").Total += arDobles(2)

                        .Item("10").Exento += arDobles(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        'Horas Extras Dobles y Simples Periodo Actual 

                        ''----------------------------------------------------------------------------
                        'HORAS EXTRAS TRIPLES 
                        arTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTiempoExtra_.HorasExtraTriples)
                        ' Triples are fully taxable: the helper leaves element (1) at zero, so
                        ' only Total and PGR1 grow, and 11.Exento is reset to zero.
                        .Item("11").Cap1 += mTiempoExtra_.HorasExtraTriples
                        .Item("11").Total += arTriples(0)
                        .Item("PGR1").Total += arTriples(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        'HORAS EXTRAS TRIPLES 
                        ''----------------------------------------------------------------------------

                        Dim ArrayFinal() As Double
                        'Calcular Festivos
                        ArrayFinal = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTiempoExtra_.FestivoActual, 0, Factor)
                        ' Holiday days (concept 17) use the same three-part result as doubles.
                        ' They are priced by SUB_FESTIVO_, which may use the previous salary.
                        .Item("17").Cap1 += mTiempoExtra_.FestivoActual
                        .Item("17").Total += ArrayFinal(0)
                        .Item("EX17").Total += ArrayFinal(1)
                        .Item("PGR1").Total += ArrayFinal(2)
                        .Item("17").Exento += ArrayFinal(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        'Calcular Dias de Descanso
                        ArrayFinal = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTiempoExtra_.DescansoActuales, 0, Factor)
                        ' Rest days worked (concept 18) are priced at twice the daily wage by
                        ' SUB_DESCANSO_ and split the same way.
                        .Item("18").Cap1 += mTiempoExtra_.DescansoActuales
                        .Item("18").Total += ArrayFinal(0)
                        .Item("EX18").Total += ArrayFinal(1)
                        .Item("PGR1").Total += ArrayFinal(2)
                        .Item("18").Exento += ArrayFinal(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If

                Next
            End With


            With mCONCEPTOS
                ' The three exempt mirrors are added to the running EXEN. c_EXEN_EXENTOS_NOMINA_
                ' later rebuilds EXEN from each concept's Exento, so these additions last only
                ' until then.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total
            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Triple-time pricing: gross = SueldoDiario / 8 × 3 × hours, all of it taxable. Example:
    ''' SueldoDiario 400 and 3 hours give 50 × 3 × 3 = 450 in elements (0) and (2). With zero or
    ''' negative hours every element stays zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' ArraySalida(3) declares four elements, indexes 0 to 3; callers read 0 to 2.
        Dim ArraySalida(3) As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    ArraySalida(0) = (.SueldoDiario / 8) * 3 * Horas
                    ArraySalida(2) = ArraySalida(0)                     'Se pasa todo a gravado.
                    ArraySalida(2) = ArraySalida(0)
                End If
            End With

            ' On an exception the Catch shows a message and the function ends without Return. The
            ' caller then gets Nothing, its indexing raises in turn, and p_10_HORAS_EXTRAS_
            ' catches that.
            Return ArraySalida
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Double-time pricing with an exempt ceiling. Gross = SueldoDiario / 8 × 2 × hours. A worker
    ''' at or below the minimum wage gets all of it exempt. Otherwise half is exempt, up to
    ''' MaxExentos = minimum × 5 × nExentos, and the rest is taxable. Example with minimum 100
    ''' (ceiling 500) and 9 hours: SueldoDiario 400 gives 900, split 450 exempt and 450 taxable;
    ''' SueldoDiario 800 gives 1800, split 500 and 1300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim ArraySalida(3) As Double                ' Exentos y Gravados 
        Dim SalarioMinimo, MaxExentos As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        MaxExentos = SalarioMinimo * 5 * nExentos

                        ArraySalida(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        ' At or below the minimum, element (2) stays zero, so none of this pay is
                        ' taxable.
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            ArraySalida(1) = ArraySalida(0)
                        Else
                            If ArraySalida(0) / 2 <= MaxExentos Then
                                ArraySalida(1) = ArraySalida(0) / 2
                                ArraySalida(2) = ArraySalida(0) / 2
                            Else
                                ArraySalida(1) = MaxExentos
                                ArraySalida(2) = ArraySalida(0) - MaxExentos
                            End If
                        End If
                    End If
                End With
            End With

            Return ArraySalida
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pricing: gross = SueldoDiario × 2 × days. The exempt rules match the doubles
    ''' helper, but the half-exempt test also counts MontoAnterior against the ceiling. Example with
    ''' minimum 100, nExentos 1, SueldoDiario 400 and 1 day: gross is 800. With MontoAnterior 0,
    ''' half (400) fits within 500, so 400 is exempt and 400 taxable. With MontoAnterior 200, 300 is
    ''' exempt and 500 taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim ArraySalida(3) As Double
        Dim SalarioMinimo, MaxExentos As Double

        Try
            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        MaxExentos = SalarioMinimo * 5 * nExentos
                        ArraySalida(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            ArraySalida(1) = ArraySalida(0)
                        Else
                            If (ArraySalida(0) / 2) + MontoAnterior <= MaxExentos Then
                                ArraySalida(1) = ArraySalida(0) / 2
                                ArraySalida(2) = ArraySalida(0) / 2
                            Else
                                ArraySalida(1) = (MaxExentos - MontoAnterior)
                                ArraySalida(2) = (ArraySalida(0) - MaxExentos) + MontoAnterior
                            End If
                        End If
                    End If
                End With
            End With

            Return ArraySalida
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_DESCANSO_( : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pricing uses the same split as SUB_DESCANSO_, except the daily wage can fall back to
    ''' SalarioAnterior. That happens when the worker had a movement in the period and the first
    ''' holiday found in the period's cut range falls on or before FechaModificacion; the holiday is
    ''' then paid at the old salary. The minimum-wage test still compares the worker's current
    ''' SueldoDiario.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim ArraySalida(3) As Double
        Dim SalarioMinimo, MaxExentos As Double
        Dim SueldoDiario As Double
        Dim FechaFestivo As Date

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        MaxExentos = SalarioMinimo * 5 * nExentos
                        SueldoDiario = mTRABAJADOR.SueldoDiario

                        'INCLUIMOS VALIDACION DE SUELDO DIARIO PARA FESTIVOS 
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) = True Then
                            ' gdtFESTIVOS is consulted only when it exists and has rows; otherwise
                            ' the current salary is used.
                            If gdtFESTIVOS Is Nothing = False AndAlso gdtFESTIVOS.Rows.Count > 0 Then
                                Dim wStrFilter As String
                                ' The filter keeps rows whose (mes, dia) run from the cut-start
                                ' day to the end of its month, or from the start of the cut-end
                                ' month to the cut-end day. Example: a cut from month 3 day 25 to
                                ' month 4 day 10 selects mes 3 with dia ≥ 25, or mes 4 with dia ≤
                                ' 10.
                                wStrFilter = "(mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day & ") OR (mes = " & mPERIODO.FechaCorteFinal.Month & " AND dia <= " & mPERIODO.FechaCorteFinal.Day & ")"
                                Dim drFESTIVO() As DataRow = gdtFESTIVOS.Select(wStrFilter)
                                If drFESTIVO.Length > 0 Then
                                    ' Only the first matching row is used. The date text is
                                    ' day/month/year with the cut-start year, and CDate parses it
                                    ' under the current culture.
                                    Dim wStrFecha As String() = New String() {drFESTIVO(0).Item("dia").ToString, "/", drFESTIVO(0).Item("mes").ToString, "/", mPERIODO.FechaCorteInicial.Year}
                                    FechaFestivo = CDate(String.Concat(wStrFecha))

                                    ' A holiday on or before the salary change is priced at the
                                    ' previous daily salary.
                                    If FechaFestivo <= mTRABAJADOR.FechaModificacion Then
                                        SueldoDiario = mTRABAJADOR.SalarioAnterior
                                    End If
                                End If
                            End If
                        End If

                        ' Gross uses the local SueldoDiario, which may have been replaced.
                        ' Example: SalarioAnterior 350 and 1 day give 700.
                        ArraySalida(0) = SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            ArraySalida(1) = ArraySalida(0)
                        Else
                            If (ArraySalida(0) / 2) + MontoAnterior <= MaxExentos Then
                                ArraySalida(1) = ArraySalida(0) / 2
                                ArraySalida(2) = ArraySalida(0) / 2
                            Else
                                ArraySalida(1) = (MaxExentos - MontoAnterior)
                                ArraySalida(2) = (ArraySalida(0) - MaxExentos) + MontoAnterior
                            End If
                        End If
                    End If
                End With
            End With

            Return ArraySalida
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 12 uses the template of 03. When not captured its Total is kept as is; it is fully
    ''' taxable and reaches PGR1 only through c_PGR1_PERCEPCION_GRAVADA_.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("12")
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
            System.Windows.Forms.MessageBox.Show("p_12_ANTICIPO_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13 follows the template of 03: the first nonzero captured Cap, zero when captured
    ''' with all Caps zero, untouched when not captured.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("13")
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
            System.Windows.Forms.MessageBox.Show("p_13_GRATIFICACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 14 follows the template of 03; the amount is taken as entered, with no day or salary
    ''' arithmetic.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("14")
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
            System.Windows.Forms.MessageBox.Show("p_14_RETROACTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts, concept 15. Cap1 is a shift count priced at twice SueldoDiario whether or not
    ''' the concept is captured; only a captured Cap1 of zero forces zero. Example: 2 shifts at
    ''' SueldoDiario 300 give 1200, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16 follows the template of 03.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("16")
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
            System.Windows.Forms.MessageBox.Show("p_16_COMPENSACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium, concept 19, with exempt mirror EX19. Only captured entries compute: with
    ''' Cap1 zero, Cap2 is the Sunday count; a nonzero Cap1 is the count but first passes exclusion
    ''' checks. Total = Sundays × SueldoDiario × gPARAMS02.PrimaDominical. Up to one minimum wage
    ''' per Sunday is exempt and the excess goes to PGR1. Example: 2 Sundays, SueldoDiario 500,
    ''' PrimaDominical 0.25, minimum 100: Total 250, exempt 200, taxable 50.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim SueldoMinimo As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("19").Capturado Then
                            ' The Cap2 test holds for any value, so this branch runs whenever Cap1
                            ' is zero; a Cap2 of zero then yields a zero Total.
                            If .Item("19").Cap1 = 0 And (.Item("19").Cap2 <> 0 Or .Item("19").Cap2 = 0) Then
                                .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                                SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                ' Only an amount strictly above the per-Sunday ceiling is split;
                                ' an amount equal to it stays fully exempt.
                                If .Item("19").Total > SueldoMinimo * .Item("19").Cap2 Then
                                    .Item("EX19").Total = SueldoMinimo * .Item("19").Cap2
                                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (SueldoMinimo * .Item("19").Cap2))
                                    .Item("19").Exento = SueldoMinimo * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            ElseIf .Item("19").Cap1 <> 0 Then
                                'Tipo de trabajador, departamento y puesto que no pagan prima dominical
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then Exit Function
                                'No paga prima dominical si su descanso semanal es domingo
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or _
                                    mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function
                                ' Same pricing and split as the Cap2 branch, using Cap1 as the
                                ' Sunday count.
                                .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                                SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If .Item("19").Total > SueldoMinimo * .Item("19").Cap1 Then
                                    .Item("EX19").Total = SueldoMinimo * .Item("19").Cap1
                                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (SueldoMinimo * .Item("19").Cap1))
                                    .Item("19").Exento = SueldoMinimo * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                        ' This runs whenever no exclusion exited, even when nothing was computed,
                        ' and then adds EX19's existing value.
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay, concept 20. Any nonzero Cap is a day count priced at SueldoDiario; Capturado
    ''' is not checked, and only Cap1 is also copied to DIAS.Cap1. With all Caps zero, DIAS.Total
    ''' from c_DIAS_DIAS_VACACIONES_ is priced; when that is zero, Total keeps its prior value.
    ''' Example: 6 days at 300 give 1800, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'Aqui se puede capturar directamente los dias de vacaciones o dejar que el sistema los calcule.
                    'Recibe como parámetro Salario Diario.
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("DIAS").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
                        End If
                    End If
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Chooses the vacation-premium rule from gPARAMS02.TipoPrimaVacacional. 'P' is proportional to
    ''' this period's vacation pay; 'A' pays only in the period that holds the hire anniversary. Any
    ''' other value leaves 21 and EX21 untouched and adds nothing to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function


    '   Se autodefine 
    Public Overridable Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Proportional vacation premium, concept 21, with exempt mirror EX21. The premium
        ' percentage comes from dbTIPOSINTEGRACION by worker type and seniority. The exempt
        ' ceiling is 15 minimum wages, counted against the year's EX21 accumulation when annual
        ' data is supplied. The taxable excess is added to PGR1 and EX21 to EXEN.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim Dias As Integer = 0

                        ' FechaIngreso falls back to FechaAlta when it holds the default Date
                        ' value.
                        Dim FechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                        ' DateDiff by Year counts calendar-year boundaries, not full years,
                        ' between the hire date and the day before the period starts; 1 is then
                        ' added. Example: a worker hired in December, with a period starting the
                        ' following February, gets 1 + 1 = 2 after only a couple of months.
                        Dim Antig As Integer = DateDiff(DateInterval.Year, FechaIngreso, mPERIODO.FechaInicial.AddDays(-1)) + 1

                        ' antiguedad is compared as text. With no matching row, Dias and PctjePma
                        ' stay zero, so an uncaptured premium is zero.
                        Dim drDiasDatosVac() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antig & "'")
                        Dim PctjePma As Integer = 0
                        If drDiasDatosVac.Length > 0 Then
                            Dias = drDiasDatosVac(0).Item("dias_vacaciones")
                            PctjePma = drDiasDatosVac(0).Item("porcentaje_prima")
                        End If

                        'Calculo del Tope exento
                        Dim Exentos As Double
                        ' The exempt ceiling is minimum wage × 15; a minimum of 100 gives 1500.
                        Exentos = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        ' Captured: Cap1 is a day count priced at SueldoDiario × PctjePma%, Cap2
                        ' is an amount, and Cap3 is a percentage of vacation pay (20 + 20A). Not
                        ' captured: (20 + 20A) × PctjePma%. Example: vacation pay 3000 at 25%
                        ' gives 750.
                        If mCONCEPTOS.Item("21").Capturado Then
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * PctjePma / 100
                            ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                            ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                            Else
                                mCONCEPTOS.Item("21").Total = 0
                            End If
                        Else
                            '29 de agosto 2011 ****************************
                            'El pago de la prima vacacional es auntomático  
                            mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * PctjePma / 100

                        End If

                        'Se agrega funcionalidad para reclasificar parte del monto de la prima vacacional que exceda del salario minimo
                        'y se envie a exentos.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            ' Annual branch: the remaining ceiling is the full 15 minimum wages in
                            ' the year's first period; otherwise it is the ceiling less the EX21
                            ' already accumulated this year, floored at zero. Example: ceiling
                            ' 1500, accumulated 1000, premium 750: 500 remains, so 500 is exempt
                            ' and 250 is added to PGR1.
                            With mCONCEPTOSANUALES.Item("EX21")
                                Dim _Acumulado As Double
                                If mPERIODO.IsAnioInicio Then
                                    _Acumulado = Exentos
                                Else
                                    _Acumulado = Exentos - .AcumuladoAnual
                                End If
                                If _Acumulado < 0 Then _Acumulado = 0
                                'Primero revisamos el monto acumulado de lo real contra el tope exento...si ya superó el tope entonces
                                'No se aplica exento.
                                If _Acumulado > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = _Acumulado
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - _Acumulado)
                                    mCONCEPTOS.Item("21").Exento = _Acumulado
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End With
                        Else
                            ' Without annual data the ceiling applies to this payment alone. A
                            ' premium of 2000 against a ceiling of 1500 gives 1500 exempt and 500
                            ' taxable; a premium at or below the ceiling, or zero, is fully
                            ' exempt.
                            If Exentos < mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                mCONCEPTOS.Item("EX21").Total = Exentos
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - Exentos)
                                mCONCEPTOS.Item("21").Exento = Exentos
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End If
                        ' EX21 joins the running EXEN on both branches.
                        mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Anniversary vacation premium, concept 21, paid in full only when this period contains the
    ''' hire anniversary. The anniversary is built from the hire day and month with the year of
    ''' DateTime.Now, the machine clock, not the period's year. Outside that window 21 is not
    ''' recalculated, but EX21's existing value is still added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        'Calculo del Tope exento
                        Dim Antig As Double
                        Dim Exentos As Double
                        Dim Dias As Integer = 0

                        ' Same exempt ceiling of 15 minimum wages as the proportional rule.
                        Exentos = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        Dim FechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                        'Calcular días pagables hasta llegar al aniversario.
                        If FechaIngreso < mPERIODO.FechaInicial And _
                            mPERIODO.FechaInicial <= CDate(FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & DateTime.Now.Year) And _
                            mPERIODO.FechaFinal >= CDate(FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & DateTime.Now.Year) Then
                            ' Seniority is the number of days from hire to two months before the
                            ' period start, divided by 365, truncated, plus 1. Example: 2000 days
                            ' give 5.48, truncated to 5, so seniority is 6.
                            Antig = DateDiff(DateInterval.Day, FechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            Antig = Decimal.Truncate(CDec(Antig))
                            Antig += 1

                            Dim drDiasDatosVac() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antig & "'")
                            Dim PctjePma As Integer = 0
                            If drDiasDatosVac.Length > 0 Then
                                Dias = drDiasDatosVac(0).Item("dias_vacaciones")
                                PctjePma = drDiasDatosVac(0).Item("porcentaje_prima")
                            End If

                            ' Premium = table vacation days × SueldoDiario × percentage. Example:
                            ' 12 days, SueldoDiario 400 and 25% give 1200. With no table row the
                            ' premium is zero.
                            mCONCEPTOS.Item("21").Total = (Dias * mTRABAJADOR.SueldoDiario * (PctjePma / 100))


                            'Se agrega funcionalidad para reclasificar parte del monto de la prima vacacional que exceda del salario minimo
                            'y se envie a exentos.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                ' The exempt split is identical to the proportional rule: the
                                ' annual remaining ceiling when annual data exists, the
                                ' per-payment ceiling otherwise.
                                With mCONCEPTOSANUALES.Item("EX21")
                                    Dim _Acumulado As Double
                                    If mPERIODO.IsAnioInicio Then
                                        _Acumulado = Exentos
                                    Else
                                        _Acumulado = Exentos - .AcumuladoAnual
                                    End If
                                    If _Acumulado < 0 Then _Acumulado = 0
                                    'Primero revisamos el monto acumulado de lo real contra el tope exento...si ya superó el tope entonces
                                    'No se aplica exento.
                                    If _Acumulado > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = _Acumulado
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - _Acumulado)
                                        mCONCEPTOS.Item("21").Exento = _Acumulado
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End With
                            Else
                                If Exentos < mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = Exentos
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - Exentos)
                                    mCONCEPTOS.Item("21").Exento = Exentos
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If
                        End If
                        mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    Public Function p_22_PREMIO_PRODUCCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_22_PREMIO_PRODUCCION_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
            System.Windows.Forms.MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
            System.Windows.Forms.MessageBox.Show("p_29_OTRAS_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus, concept 30, with exempt mirror EX30. Cap1 is a day count priced at
    ''' SueldoDiario whether or not the concept is captured; captured with Cap1 zero gives zero. Up
    ''' to 30 minimum wages a year are exempt, reduced by the EX30 already accumulated; the excess
    ''' goes to PGR2, not PGR1. mANUALES must be supplied, because its EX30 is read without a
    ''' Nothing check.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Reajuste de Reclasificación de exento.
            Dim SalAnual As Double
            'Aguinaldo
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'Monto Exento
            SalAnual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ' Example: minimum 100 gives a ceiling of 3000; 1000 already exempt this year leaves
            ' 2000. A bonus of 15 days at 400, or 6000, then splits into 2000 exempt and 4000
            ' taxable in PGR2. The floor keeps a fully used ceiling from turning negative.
            SalAnual = SalAnual - mANUALES.Item("EX30").AcumuladoAnual
            SalAnual = IIf(SalAnual < 0, 0, SalAnual)
            If mCONCEPTOS.Item("30").Total > SalAnual Then
                mCONCEPTOS.Item("EX30").Total = SalAnual
                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = SalAnual
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Within the ceiling the whole bonus is exempt and the PGR2 addition is zero.
                ' Unlike 19, 21 and 31, EX30 is not added to the running EXEN here; it reaches
                ' EXEN through 30's Exento when c_EXEN_EXENTOS_NOMINA_ sums every Exento.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Profit-sharing payment, concept 31, with exempt mirror EX31. Captured Caps set Total in the
    ''' usual order; with all Caps zero, or when not captured, Total keeps its prior value. Up to 15
    ''' minimum wages per payment are exempt, with no annual accumulation; the excess is added to
    ''' PGR1 and EX31 to EXEN. Example: minimum 100 and payment 2500 give 1500 exempt and 1000
    ''' taxable.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'Reajuste de Reclasificación de exento.
        Dim SalAnual As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("31").Capturado Then
                            If mCONCEPTOS.Item("31").Cap1 <> 0 Then
                                mCONCEPTOS.Item("31").Total = mCONCEPTOS.Item("31").Cap1
                            ElseIf mCONCEPTOS.Item("31").Cap2 <> 0 Then
                                mCONCEPTOS.Item("31").Total = mCONCEPTOS.Item("31").Cap2
                            ElseIf mCONCEPTOS.Item("31").Cap3 <> 0 Then
                                mCONCEPTOS.Item("31").Total = mCONCEPTOS.Item("31").Cap3
                            End If
                        End If
                        'Exento
                        SalAnual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If mCONCEPTOS.Item("31").Total > SalAnual Then
                            mCONCEPTOS.Item("EX31").Total = SalAnual
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)
                            mCONCEPTOS.Item("31").Exento = SalAnual
                            mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
                        Else
                            mCONCEPTOS.Item("EX31").Total = mCONCEPTOS.Item("31").Total
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + 0
                            mCONCEPTOS.Item("31").Exento = mCONCEPTOS.Item("31").Total
                            mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
                        End If


                        mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX31").Total
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Attendance bonus, concept 41; Total is zeroed first. When not captured it is paid only when
    ''' SueldoIntegrado is at least twice SalarioMinimoDf. Worker types starting with 'S' use
    ''' PremioAsistenciaSc and others PremioAsistenciaCc; a parameter of zero or less falls back to
    ''' three times SalarioMinimoDf. Example: SalarioMinimoDf 100, SueldoIntegrado 250 and parameter
    ''' 0 give 300. The bonus is fully taxable but is not added to PGR1 here.
    ''' </summary>
    Public Overridable Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("41")
                mCONCEPTOS.Item("41").Total = 0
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
                    Dim SalMinimoDf As Double = gPARAMS02.SalarioMinimoDf
                    If mTRABAJADOR.SueldoIntegrado >= SalMinimoDf * 2 Then
                        ' Mid(…, 1, 1) reads the first character of TipoTrabajador, so 'SA', 'SB'
                        ' and 'SC' all take the Sc parameter.
                        If Mid(mTRABAJADOR.TipoTrabajador, 1, 1) = "S" Then
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                mCONCEPTOS.Item("41").Total = gPARAMS02.PremioAsistenciaSc
                            Else
                                mCONCEPTOS.Item("41").Total = SalMinimoDf * 3
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaCc > 0 Then
                                mCONCEPTOS.Item("41").Total = gPARAMS02.PremioAsistenciaCc
                            Else
                                mCONCEPTOS.Item("41").Total = SalMinimoDf * 3
                            End If
                        End If
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_41_PREMIO_ASISTENCIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Food vouchers, concept 45. Captured Caps apply in order, and all zero leaves Total as is.
    ''' When not captured, the Sc or Cc parameter is chosen by the first letter of TipoTrabajador.
    ''' The whole amount is exempt and recorded in EX49, the mirror shared with
    ''' c_49_PREVISION_SOCIAL_, which overwrites EX49 when it runs.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("45").Capturado Then
                    If .Item("45").Cap1 <> 0 Then
                        .Item("45").Total = .Item("45").Cap1
                    ElseIf mCONCEPTOS.Item("45").Cap2 <> 0 Then
                        .Item("45").Total = .Item("45").Cap2
                    ElseIf .Item("45").Cap3 <> 0 Then
                        .Item("45").Total = .Item("45").Cap3
                    End If
                Else
                    If Mid(mTRABAJADOR.TipoTrabajador, 1, 1) = "S" Then
                        .Item("45").Total = gPARAMS02.ValesDespensaSc
                    Else
                        .Item("45").Total = gPARAMS02.ValesDespensaCc
                    End If
                End If
                ' EX49 is replaced, not added to, before it is added to EXEN.
                .Item("EX49").Total = .Item("45").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                .Item("45").Exento = .Item("45").Total
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_45_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 48 follows the template of 03. d_51B_REGLAMENTO_86_ reads its Total when its
    ''' Reglamento is 86.
    ''' </summary>
    Public Function p_48_COMPENSACION_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("48")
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
            System.Windows.Forms.MessageBox.Show("p_48_COMPENSACION_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net salary adjustment, concept 50: the first nonzero Cap regardless of Capturado, otherwise
    ''' the prior Total. It is fully taxable and added to the running PGR1.
    ''' c_01A_DIVISAS_EXTRANJERAS_ may write 50's Cap1 and mark the concept captured.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    '   LAYOUT : BASE MENSUAL 
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Table-driven tax, used for any Tabla_Ispt other than '99'. The taxable base is PGR1. Tax
        ' and subsidy come from CLS_IMPUESTOS for the period's table and are stored in IMP1 and
        ' CRED. A positive difference is the withholding in 51; a negative one is stored, still
        ' negative, in 51A. Example: tax 500 and subsidy 650 give 51 = 0 and 51A = −150.
        Try
            With mTRABAJADOR
                Dim Gravado, Causado As Double
                Gravado = mCONCEPTOS.Item("PGR1").Total
                Dim iCausado As Double = 0
                Dim Subsidio As Double = 0

                ' With no taxable base both stay zero, which gives a zero difference.
                If Gravado > 0 Then
                    iCausado = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, Gravado)
                    Subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, Gravado)
                End If
                mCONCEPTOS.Item("IMP1").Total = iCausado
                mCONCEPTOS.Item("CRED").Total = Subsidio
                Causado = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

                ' An exactly zero difference matches neither branch, so 51 and 51A keep their
                ' earlier values.
                If Causado > 0 Then
                    mCONCEPTOS.Item("51").Total = Causado
                    mCONCEPTOS.Item("51A").Total = 0
                ElseIf Causado < 0 Then
                    mCONCEPTOS.Item("51").Total = 0
                    mCONCEPTOS.Item("51A").Total = Causado
                End If

                ' A captured 51 replaces the computed value and clears 51A; a captured 51A, tested
                ' afterwards, clears 51. When both are captured, 51A wins and 51 ends at zero. A
                ' captured concept with all Caps zero keeps the computed value.
                If mCONCEPTOS.Item("51").Capturado Then
                    mCONCEPTOS.Item("51A").Total = 0
                    If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                    ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                    ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                    End If
                End If

                If mCONCEPTOS.Item("51A").Capturado Then
                    mCONCEPTOS.Item("51").Total = 0
                    If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                    ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                    ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly-base tax, used when Tabla_Ispt is '99' and always by ProcesarCalculoAguinaldo. The
    ''' period's taxable PGR1 is turned into a monthly amount and taxed with the monthly tables. In
    ''' the month's first period the result is prorated to the period's days; in later periods it is
    ''' reduced by what the month already withheld. Tax, subsidy and credit land in IMP1, SUBN and
    ''' CRED; the net goes to 51 when positive and to 51A otherwise. A captured 51 bypasses all of
    ''' this.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mANUALES
                With mCONCEPTOS.Item("51")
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
                        With mTRABAJADOR
                            With mCONCEPTOS
                                With mPERIODO
                                    Dim DIAS2, DIAS2ACUMULADOS As Double
                                    Dim Salarios As Double
                                    Dim ImpuestosReales As Double
                                    Dim ImpuestosTotales As Double
                                    Dim Factor, LimiteInferior, ImpuestoReal As Double
                                    Dim FactorSubs, LimiteInferiorSubs, ImpuestoRealSubs As Double
                                    Dim CuotaFijaCrt As Double

                                    Dim R_Isr As Double

                                    ' Paid days of the period: worked (DVIG) + vacation (DIAS) +
                                    ' pending (DPEND). DIAS2ACUMULADOS sums the same three from
                                    ' the month's accumulations.
                                    DIAS2 = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPEND").Total
                                    DIAS2ACUMULADOS = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DIAS").AcumuladoMensual

                                    ' In the month's first regular period, the monthly base = PGR1
                                    ' / days × 30; PGR1 6000 over 15 days gives 12000. A special
                                    ' period flagged PTU uses PGR1 plus the month's accumulated
                                    ' PGR1. A special period that is not PTU leaves the base at
                                    ' zero. Later periods of the month also add the month's
                                    ' accumulated PGR1 to this period's.
                                    If mPERIODO.IsMesInicio Then
                                        If mPERIODO.IsEspecial = False And mPERIODO.IsEspecial2 = False Then
                                            If DIAS2 > 0 Then
                                                Salarios = mCONCEPTOS.Item("PGR1").Total / DIAS2 * 30
                                            Else
                                                Salarios = 0
                                            End If
                                        ElseIf mPERIODO.IsPtu Then
                                            Salarios = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                                        End If
                                    Else
                                        Salarios = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                                    End If


                                    ' A captured PGR1 replaces the taxable base with Cap1, or
                                    ' zero. The monthly base is then recomputed from it by the
                                    ' same days × 30 rule, whatever the period kind.
                                    If mCONCEPTOS.Item("PGR1").Capturado Then
                                        If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                            Salarios = IIf(DIAS2 > 0, mCONCEPTOS.Item("PGR1").Total / DIAS2 * 30, 0)
                                        Else
                                            mCONCEPTOS.Item("PGR1").Total = 0
                                            Salarios = IIf(DIAS2 > 0, mCONCEPTOS.Item("PGR1").Total / DIAS2 * 30, 0)
                                        End If
                                    End If

                                    'Aqui van las formulas de tabla de impuestos. BASE MENUSAL

                                    Dim TablaImpuesto As CLS_TABLAS_IMPUESTOS
                                    Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS
                                    Dim TablaCredito As CLS_TABLAS_IMPUESTOS

                                    ' Three lookups by monthly base: the tax, subsidy and credit
                                    ' brackets. Each gives LimiteInferior, CuotaFija and
                                    ' Excedente, the last as a percentage.
                                    TablaImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Salarios)
                                    TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Salarios)
                                    TablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Salarios)

                                    LimiteInferior = TablaImpuesto.LimiteInferior
                                    ImpuestoReal = TablaImpuesto.CuotaFija
                                    Factor = TablaImpuesto.Excedente / 100
                                    ' Monthly tax = (base − lower limit) × marginal rate + fixed
                                    ' fee. Example: base 12000, limit 10000, rate 20% and fee 1000
                                    ' give 1400.
                                    ImpuestosReales = ((Salarios - LimiteInferior) * Factor) + ImpuestoReal

                                    ' In the month's first regular period, 1400 / 30 × 15 days =
                                    ' 700 goes into IMP1. A PTU period takes the full monthly
                                    ' figure. Later periods take the monthly figure minus the IMP1
                                    ' already accumulated this month, so the month's withholding
                                    ' adds up to the monthly tax.
                                    If mPERIODO.IsMesInicio Then
                                        If mPERIODO.IsEspecial = False And mPERIODO.IsEspecial2 = False Then
                                            mCONCEPTOS.Item("IMP1").Total = (ImpuestosReales / 30) * DIAS2
                                        ElseIf mPERIODO.IsPtu Then
                                            mCONCEPTOS.Item("IMP1").Total = ImpuestosReales
                                        End If
                                    Else
                                        mCONCEPTOS.Item("IMP1").Total = ImpuestosReales - mANUALES.Item("IMP1").AcumuladoMensual

                                    End If

                                    LimiteInferiorSubs = TablaSubsidio.LimiteInferior
                                    ImpuestoRealSubs = TablaSubsidio.CuotaFija
                                    FactorSubs = TablaSubsidio.Excedente / 100
                                    ' ImpuestosTotales is the subsidy-table amount scaled by
                                    ' gPARAMS02.FactorSubcidio, so the SUBN expressions below
                                    ' equal that amount × (1 − FactorSubcidio). The subsidy excess
                                    ' is multiplied by both the tax rate (Factor) and the subsidy
                                    ' rate (FactorSubs).
                                    ImpuestosTotales = (((Salarios - LimiteInferiorSubs) * Factor * FactorSubs) + ImpuestoRealSubs) * gPARAMS02.FactorSubcidio

                                    If mPERIODO.IsMesInicio Then
                                        If mPERIODO.IsEspecial = False And mPERIODO.IsEspecial2 = False Then
                                            ' In the month's first period SUBN is prorated by
                                            ' days, as IMP1 is.
                                            mCONCEPTOS.Item("SUBN").Total = ((((Salarios - LimiteInferiorSubs) * Factor * FactorSubs) + ImpuestoRealSubs - ImpuestosTotales) / 30) * DIAS2
                                        ElseIf mPERIODO.IsPtu Then
                                            mCONCEPTOS.Item("SUBN").Total = (Salarios - LimiteInferiorSubs) * Factor * FactorSubs + ImpuestoRealSubs - ImpuestosTotales
                                        End If
                                    Else
                                        ' Later periods subtract the worker's SUBN_anterior, a
                                        ' value kept on the worker rather than the monthly
                                        ' accumulation used for IMP1 and CRED.
                                        mCONCEPTOS.Item("SUBN").Total = (Salarios - LimiteInferiorSubs) * Factor * FactorSubs + ImpuestoRealSubs - ImpuestosTotales - mTRABAJADOR.SUBN_anterior
                                    End If

                                    ' The credit is the bracket's fixed fee. It is prorated by
                                    ' days in the month's first regular period, zero for PTU, and
                                    ' net of the month's accumulated CRED in later periods.
                                    ' Example: a fee of 400 over 15 days gives 200.
                                    CuotaFijaCrt = TablaCredito.CuotaFija
                                    If mPERIODO.IsMesInicio Then
                                        If mPERIODO.IsEspecial = False And mPERIODO.IsEspecial2 = False Then
                                            mCONCEPTOS.Item("CRED").Total = (CuotaFijaCrt / 30) * DIAS2
                                        ElseIf mPERIODO.IsPtu Then
                                            mCONCEPTOS.Item("CRED").Total = 0
                                        End If
                                    Else
                                        mCONCEPTOS.Item("CRED").Total = (CuotaFijaCrt - mANUALES.Item("CRED").AcumuladoMensual)
                                    End If

                                    ' A captured CRED replaces the computed credit with Cap1, or
                                    ' zero.
                                    If mCONCEPTOS.Item("CRED").Capturado Then
                                        If mCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                                            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                                        Else
                                            mCONCEPTOS.Item("CRED").Total = 0
                                        End If
                                    End If

                                    '///////////////////////////////////////////////////////////////////////////////////////////
                                    '////////////////// LOGICA : RENTA Y SUBSIDIO //////////////////////////////////////////////
                                    '///////////////////////////////////////////////////////////////////////////////////////////

                                    R_Isr = mCONCEPTOS.Item("IMP1").Total - (mCONCEPTOS.Item("SUBS").Total + mCONCEPTOS.Item("CRED").Total)
                                    ' R_Isr = IMP1 − (SUBS + CRED); SUBS is read as it stands in
                                    ' the collection, not the SUBN computed above. A positive
                                    ' result is withheld in 51. Otherwise 51 is zero and 51A
                                    ' receives the non-positive amount. In the month's first
                                    ' regular period 51A takes it in full, and zero for PTU. In
                                    ' later periods it is prorated by DIAS2 / 30 when
                                    ' PGR1_anterior is zero, so −300 with 15 days gives −150.
                                    If R_Isr > 0 Then
                                        'PAGAR 
                                        mCONCEPTOS.Item("51").Total = R_Isr
                                        mCONCEPTOS.Item("51A").Total = 0
                                    Else
                                        If mPERIODO.IsMesInicio Then
                                            mCONCEPTOS.Item("51").Total = 0

                                            If mPERIODO.IsEspecial = False And mPERIODO.IsEspecial2 = False Then
                                                mCONCEPTOS.Item("51A").Total = R_Isr
                                            ElseIf mPERIODO.IsPtu Then
                                                mCONCEPTOS.Item("51A").Total = 0
                                            End If
                                        Else
                                            mCONCEPTOS.Item("51").Total = 0
                                            If mTRABAJADOR.PGR1_anterior = 0 Then
                                                R_Isr = R_Isr / 30 * DIAS2
                                                mCONCEPTOS.Item("51A").Total = R_Isr
                                            Else
                                                mCONCEPTOS.Item("51A").Total = R_Isr
                                            End If
                                        End If
                                    End If

                                    ' A captured 51A finally replaces its computed value with
                                    ' Cap1, or zero.
                                    If mCONCEPTOS.Item("51A").Capturado Then
                                        If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                                            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                                        Else
                                            mCONCEPTOS.Item("51A").Total = 0
                                        End If
                                    End If

                                End With
                            End With
                        End With

                    End If
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_HYATTrm.d_51_ISPT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tax on extraordinary payments whose Reglamento is 86 (concepts 30, 21, 48 and 04), with the
    ''' result in 51B. Each amount is spread to a monthly share (amount / 365 × 30) and added to a
    ''' 30-day salary. The extra tax this causes, divided by the share, gives a rate that is applied
    ''' to the whole amount. The four results are summed unless 51B is captured.
    ''' </summary>
    Public Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mTRABAJADOR
                'PARA TIEMPO EXTRA 
                With mCONCEPTOS
                    Dim DiasMesAct As Integer

                    Dim Salario30, Salario30_1, Salario30_2, Salario30_3 As Double
                    Dim Imp, Fact As Double
                    Dim Tiempo29, Tiempo21, Tiempo48, Tiempo04, SalTiempo As Double

                    Dim iTiempo29, iTiempo21, iTiempo48, iTiempo04 As Double

                    Dim CalculoImpuestos30_1 As New CLS_IMPUESTOS
                    Dim CalculoImpuestos30_2 As New CLS_IMPUESTOS
                    Dim CalculoImpuestos30_3 As New CLS_IMPUESTOS

                    With mPERIODO
                        DiasMesAct = 30
                        ' The reference monthly salary, SueldoDiario × 30, is taxed once here and
                        ' serves as the baseline for every difference below.
                        Salario30 = mTRABAJADOR.SueldoDiario * DiasMesAct

                        CalculoImpuestos30_1.CalculoReglamento113_(Salario30)

                        'Tomando en cuenta solo las horas extras
                        '29%
                        If mCONCEPTOS.Item("30").Reglamento = 86 Then
                            ' A captured 51B or 51D takes the aguinaldo part straight from its
                            ' Cap1, skipping the calculation.
                            If mCONCEPTOS.Item("51B").Capturado Then
                                iTiempo29 = mCONCEPTOS.Item("51B").Cap1
                            ElseIf mCONCEPTOS.Item("51D").Capturado Then
                                iTiempo29 = mCONCEPTOS.Item("51D").Cap1
                            Else

                                ' Only the taxable part of the bonus (30 minus EX30) is
                                ' considered. Example: 3650 gives a monthly share of 300. If the
                                ' tax on salary + 300 exceeds the baseline tax by 45, the rate is
                                ' 0.15 and the tax is 547.50.
                                Tiempo29 = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                                Salario30_1 = (Tiempo29 / 365) * DiasMesAct
                                SalTiempo = Salario30 + Salario30_1

                                CalculoImpuestos30_2.CalculoReglamento113_(SalTiempo)

                                Imp = CalculoImpuestos30_2.ISPT - CalculoImpuestos30_1.ISPT
                                ' A zero share would divide by zero, so the tax is set to zero
                                ' instead.
                                If Not Salario30_1 = 0 Then
                                    Fact = Imp / Salario30_1
                                    iTiempo29 = Tiempo29 * Fact
                                Else
                                    iTiempo29 = 0
                                End If

                            End If
                        Else
                            iTiempo29 = 0
                        End If

                        '21%
                        If mCONCEPTOS.Item("21").Reglamento = 86 Then

                            ' The vacation premium uses its taxable part (21 minus EX21); 48 and
                            ' 04 below use their full Total.
                            Tiempo21 = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("EX21").Total
                            Salario30_3 = (Tiempo21 / 365) * DiasMesAct
                            SalTiempo = Salario30 + Salario30_3

                            CalculoImpuestos30_3.CalculoReglamento113_(SalTiempo)

                            Imp = CalculoImpuestos30_3.ISPT - CalculoImpuestos30_1.ISPT
                            If Not Salario30_3 = 0 Then
                                Fact = Imp / Salario30_3
                                iTiempo21 = Tiempo21 * Fact
                            Else
                                iTiempo21 = 0
                            End If
                        Else
                            iTiempo21 = 0
                        End If

                        '48%
                        If mCONCEPTOS.Item("48").Reglamento = 86 Then
                            Tiempo48 = mCONCEPTOS.Item("48").Total
                            Salario30_2 = (Tiempo48 / 365) * DiasMesAct
                            SalTiempo = Salario30 + Salario30_2

                            ' CalculoImpuestos30_3 is shared by the 21, 48 and 04 blocks; each
                            ' block calls CalculoReglamento113_ on it before reading ISPT.
                            CalculoImpuestos30_3.CalculoReglamento113_(SalTiempo)

                            Imp = CalculoImpuestos30_3.ISPT - CalculoImpuestos30_1.ISPT
                            If Not Salario30_2 = 0 Then
                                Fact = Imp / Salario30_2
                                iTiempo48 = Tiempo48 * Fact
                            Else
                                iTiempo48 = 0
                            End If
                        Else
                            iTiempo48 = 0
                        End If

                        '04%
                        If mCONCEPTOS.Item("04").Reglamento = 86 Then
                            Tiempo04 = mCONCEPTOS.Item("04").Total
                            Salario30_2 = (Tiempo04 / 365) * DiasMesAct
                            SalTiempo = Salario30 + Salario30_2

                            CalculoImpuestos30_3.CalculoReglamento113_(SalTiempo)

                            Imp = CalculoImpuestos30_3.ISPT - CalculoImpuestos30_1.ISPT
                            If Not Salario30_2 = 0 Then
                                Fact = Imp / Salario30_2
                                iTiempo04 = Tiempo04 * Fact
                            Else
                                iTiempo04 = 0
                            End If
                        Else
                            iTiempo04 = 0
                        End If

                        ' A captured 51B takes Cap1 as it stands, ignoring all four computed
                        ' parts.
                        If mCONCEPTOS.Item("51B").Capturado Then
                            mCONCEPTOS.Item("51B").Total = mCONCEPTOS.Item("51B").Cap1
                        Else
                            mCONCEPTOS.Item("51B").Total = iTiempo29 + iTiempo21 + iTiempo48 + iTiempo04
                        End If
                    End With 'end with mperiodo
                End With 'end with mconceptos
            End With 'end with mtrabajador

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_HYATTrm.d_51B_REGLAMENTO_86 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PTU-period tax on concept 04 when its Reglamento is 80, written to 51 rather than 51B. It
    ''' taxes a 30-day salary with and without 04's full Total, with no /365 spreading, and takes
    ''' the difference as the tax. IMP1 and CRED receive the differences between the two
    ''' calculations' tax and credit. Both calculations must give a positive ISPT, otherwise the tax
    ''' is zero.
    ''' </summary>
    Public Function d_51B_REGLAMENTO_86_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DiasMesAct As Integer
                    Dim Salario30, Salario30_2 As Double
                    Dim Imp, Fact As Double
                    Dim Tiempo04, SalTiempo As Double

                    Dim iTiempo04 As Double

                    Dim CalculoImpuestos30_1 As New CLS_IMPUESTOS
                    Dim CalculoImpuestos30_2 As New CLS_IMPUESTOS
                    Dim CalculoImpuestos30_3 As New CLS_IMPUESTOS

                    With mPERIODO
                        DiasMesAct = 30
                        Salario30 = mTRABAJADOR.SueldoDiario * DiasMesAct

                        CalculoImpuestos30_1.CalculoReglamento113_ESPECIAL_(Salario30)

                        If mCONCEPTOS.Item("04").Reglamento = 80 Then
                            Tiempo04 = mCONCEPTOS.Item("04").Total
                            Salario30_2 = Salario30 + Tiempo04

                            CalculoImpuestos30_3.CalculoReglamento113_ESPECIAL_(Salario30_2)

                            If CalculoImpuestos30_3.ISPT > 0 And CalculoImpuestos30_1.ISPT > 0 Then
                                Imp = CalculoImpuestos30_3.ISPT - CalculoImpuestos30_1.ISPT
                                Dim ImpCP_30 As Double = CalculoImpuestos30_1.ImpuestoCausado
                                Dim CredCP_30 As Double = CalculoImpuestos30_1.CreditoAlSalario
                                Dim ImpCG_30_2 As Double = CalculoImpuestos30_3.ImpuestoCausado
                                Dim CredCG_30_2 As Double = CalculoImpuestos30_3.CreditoAlSalario

                                ' IMP1 and CRED are cleared whenever both ISPT values are
                                ' positive, even when the difference turns out not to be positive.
                                mCONCEPTOS.Item("IMP1").Total = 0
                                mCONCEPTOS.Item("CRED").Total = 0
                                If Imp > 0 Then
                                    iTiempo04 = Imp
                                    mCONCEPTOS.Item("IMP1").Total = ImpCP_30 - ImpCG_30_2
                                    mCONCEPTOS.Item("CRED").Total = CredCP_30 - CredCG_30_2
                                Else
                                    iTiempo04 = 0
                                End If
                            Else
                                iTiempo04 = 0
                            End If
                        Else
                            iTiempo04 = 0
                        End If

                        ' At or below a daily salary of 59.82 the tax, IMP1 and CRED are all
                        ' forced to zero.
                        If mTRABAJADOR.SueldoDiario <= 59.82 Then
                            iTiempo04 = 0
                            mCONCEPTOS.Item("IMP1").Total = 0
                            mCONCEPTOS.Item("CRED").Total = 0
                        End If

                        ' A captured 51 uses Cap1 as the tax.
                        If mCONCEPTOS.Item("51").Capturado Then
                            mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                        Else
                            mCONCEPTOS.Item("51").Total = iTiempo04
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_HYATTrm.d_51B_REGLAMENTO_86_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    '   SE PROCESA EL CALCULO DEL ISPT 
    Public Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Tax on Reglamento 79 earnings (PGR3, filled by c_PGR1_PERCEPCION_GRAVADA_). The
        ' effective rate of a full month's salary, days in the period's starting month ×
        ' SueldoDiario, is applied to PGR3. Example: SueldoDiario 400 in a 30-day month gives
        ' 12000; a tax of 1200 gives a rate of 0.1, so PGR3 2000 yields 200. A zero or negative
        ' salary leaves Total untouched.
        Try
            With mCONCEPTOS.Item("51C")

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
                    Dim Imp, Fact, Base, SalarioMensual, iSalario79, Salario79 As Double
                    Dim DiasMesActual As Integer
                    Dim CalculoImpuestos30_1 As New CLS_IMPUESTOS

                    ' This uses the days of FechaInicial's calendar month, 28 to 31, unlike the
                    ' fixed 30 used for Reglamento 86.
                    DiasMesActual = Date.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))
                    SalarioMensual = mTRABAJADOR.SueldoDiario * DiasMesActual
                    If SalarioMensual > 0 Then
                        CalculoImpuestos30_1.CalculoReglamento113_(SalarioMensual)
                        Imp = CalculoImpuestos30_1.ISPT
                        Fact = Imp / SalarioMensual
                        iSalario79 = mCONCEPTOS.Item("PGR3").Total
                        Base = iSalario79
                        Salario79 = Base * Fact
                        .Total = Salario79
                    End If
                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51C_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Annual tax adjustment, concept 51D: only captured values are applied, in Cap order;
    ''' otherwise Total stays as it arrived. d_51B_REGLAMENTO_86_ reads 51D's Cap1 when it is
    ''' captured.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("51D")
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

                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker social-security contribution, concept 52. Any nonzero Cap wins regardless of
    ''' Capturado. Otherwise a worker at or below the minimum wage pays zero. Above it, the total is
    ''' built from the latest rates in dbPORCIMSS. It combines an excess-over-three-minimums part,
    ''' two parts on the full integrated salary over worked plus absent days, and two parts on the
    ''' integrated salary capped at a multiple of the minimum over worked days only.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        Dim DiasIncap, DiasVig, DiasAus As Integer
                        Dim PrimaExcedente, PrimaPdt, PrimaCrp, PrimaIvt, PrimaCvt As Double
                        Dim ExcedenteNeto, TotalPDT, TotalCRP, TotalIVT, TotalCVT As Double
                        Dim CVe, CVEs As Integer
                        Dim AguinaldoEx, SalarioDiario, PrimaVacacionalEx As Double
                        Dim VarMinimo, MinimoIMSS As Double

                        '   OBTENER DESCONTABLES DE IMSS
                        VarMinimo = gPARAMS02.SalarioMinimoDf
                        ' VarMinimo is the fixed SalarioMinimoDf parameter used for the caps;
                        ' MinimoIMSS, from GetSalarioMinimo_, only decides the exemption.
                        MinimoIMSS = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        'INICIO DE CALCULO DCTOS DE IMS 
                        If mCONCEPTOS.Item("52").Cap1 <> 0 Then
                            mCONCEPTOS.Item("52").Total = mCONCEPTOS.Item("52").Cap1
                        ElseIf mCONCEPTOS.Item("52").Cap2 <> 0 Then
                            mCONCEPTOS.Item("52").Total = mCONCEPTOS.Item("52").Cap2
                        ElseIf mCONCEPTOS.Item("52").Cap3 <> 0 Then
                            mCONCEPTOS.Item("52").Total = mCONCEPTOS.Item("52").Cap3
                        Else

                            If mTRABAJADOR.SueldoDiario <= MinimoIMSS Then
                                mCONCEPTOS.Item("52").Total = 0
                            Else
                                PrimaVacacionalEx = ((mCONCEPTOS.Item("DIAS").Total * mCONCEPTOS.Item("21").Total) + mCONCEPTOS.Item("30").Total) / 365
                                AguinaldoEx = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mTRABAJADOR.DiasTrabajados

                                'Obtener Primas
                                SalarioDiario = mTRABAJADOR.SueldoIntegrado

                                ' The latest rate row is the one with FECHA on or before now,
                                ' newest first; Now is embedded as text in the filter. With no row
                                ' every rate stays zero and so does 52; DBNull columns read as
                                ' zero.
                                Dim drPRIMA_ACTUAL() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                                If drPRIMA_ACTUAL.Length > 0 Then
                                    With drPRIMA_ACTUAL(0)
                                        PrimaExcedente = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                                        PrimaPdt = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                                        PrimaCrp = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                                        PrimaIvt = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                                        PrimaCvt = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                                        ' CVe and CVEs are Integer, so a fractional table value is
                                        ' rounded on assignment, which changes the salary caps
                                        ' below.
                                        CVe = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                                        CVEs = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                                    End With
                                End If

                                ' DiasVig counts worked, pending and vacation days. Absences enter
                                ' only the first three parts, and incapacity enters none.
                                DiasVig = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total
                                DiasAus = mCONCEPTOS.Item("DAUS").Total
                                DiasIncap = mCONCEPTOS.Item("DINCAP").Total

                                'CALCULO NUEVO PARA EXCEDENTE 
                                ExcedenteNeto = (SalarioDiario - (VarMinimo * 3)) * (PrimaExcedente / 100) * (DiasVig + DiasAus)
                                ' Excess part: (SueldoIntegrado − 3 × minimum) × rate × days,
                                ' floored at zero. Example: SDI 500, minimum 100, rate 0.4% and 15
                                ' days give 200 × 0.004 × 15 = 12; an SDI of 250 gives zero.
                                If ExcedenteNeto < 0 Then ExcedenteNeto = 0

                                TotalPDT = SalarioDiario * (PrimaPdt / 100) * (DiasVig + DiasAus)

                                TotalCRP = SalarioDiario * (PrimaCrp / 100) * (DiasVig + DiasAus)

                                ' The integrated salary is capped at CVEs minimum wages. Example:
                                ' with CVEs 25 and minimum 100, an SDI of 3000 is charged as 2500.
                                If mTRABAJADOR.SueldoIntegrado >= CVEs * VarMinimo Then
                                    TotalIVT = VarMinimo * CVEs * (PrimaIvt / 100) * DiasVig
                                Else
                                    TotalIVT = mTRABAJADOR.SueldoIntegrado * (PrimaIvt / 100) * DiasVig
                                End If

                                If mTRABAJADOR.SueldoIntegrado >= CVe * VarMinimo Then
                                    TotalCVT = VarMinimo * CVe * (PrimaCvt / 100) * DiasVig
                                Else
                                    TotalCVT = mTRABAJADOR.SueldoIntegrado * (PrimaCvt / 100) * DiasVig
                                End If

                                If ExcedenteNeto < 0 Then ExcedenteNeto = 0

                                ' 52A is cleared only on this computed path; the captured and
                                ' below-minimum paths leave it as it is.
                                mCONCEPTOS.Item("52").Total = ExcedenteNeto + TotalPDT + TotalCRP + TotalIVT + TotalCVT
                                mCONCEPTOS.Item("52A").Total = 0
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    '   DESCUENTO CUOTA SINDICAL 
    Public Overridable Function d_53_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Union dues, concept 53, charged only in the month's last period and only when not
        ' captured. Type 'SB' pays gPARAMS02.CuotaSindicalMonto, 'SA' pays 10 per DVIG day, and
        ' 'SC' pays the parameter prorated by DVIG over 30. Example: parameter 300 and 15 days
        ' give 150 for 'SC' and 150 for 'SA'. Other types and other periods keep the prior Total.
        Try
            With mCONCEPTOS.Item("53")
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
                    If mPERIODO.IsMesFin Then
                        If mTRABAJADOR.TipoTrabajador.Trim() = "SB" Then
                            .Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf mTRABAJADOR.TipoTrabajador.Trim() = "SA" Then
                            .Total = mCONCEPTOS.Item("DVIG").Total * 10
                        ElseIf mTRABAJADOR.TipoTrabajador.Trim() = "SC" Then
                            .Total = gPARAMS02.CuotaSindicalMonto
                            .Total = (.Total / 30) * mCONCEPTOS.Item("DVIG").Total
                        End If
                    End If
                End If
                ' Deductions carry no exempt or taxable part.
                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    'INSCRIPCION SINDICAL 
    Public Overridable Function d_53A_INSCRIPCION_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Union enrollment, concept 53A: when not captured, type 'SA' is charged 2 in every
        ' period; other types keep their prior Total.
        Try
            With mCONCEPTOS.Item("53A")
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
                    If mTRABAJADOR.TipoTrabajador.Trim() = "SA" Then
                        .Total = 2
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53A_INSCRIPCION_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    '   DESCUENTO COMEDOR 
    Public Function d_54_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Cafeteria deduction, concept 54: when not captured it equals the attendance bonus 41
        ' just computed, so p_41_PREMIO_ASISTENCIA_ must run first.
        Try
            With mCONCEPTOS.Item("54")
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
                    .Total = mCONCEPTOS.Item("41").Total
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_54_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    '   ANTICIPO DE SUELDO 
    Public Function d_55_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Salary advance recovery, concept 55. Captured Caps apply in order. When not captured, a
        ' balance-managed concept gets its amount from fnCALCULaSALDoCONCEPTo with operation 'N'
        ' against mSALDOS; any other keeps its prior Total. CStr(55) gives the key '55'. The same
        ' pattern serves 60 to 64, 68, 69, 70 and 70A.
        Try
            With mCONCEPTOS.Item("55")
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
                    If .IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item(CStr(55)), mSALDOS, "N")
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_55_ANTICIPO_SUELDO_ : " & ex.Message)
        End Try
    End Function

    '   PRESTAMO PERSONAL 
    Public Function d_60_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Personal loan, concept 60, uses the balance pattern of 55.
        Try
            With mCONCEPTOS.Item("60")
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
                    If .IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item(CStr(60)), mSALDOS, "N")
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_60_PRESTAMO_PERSONAL_ : " & ex.Message)
        End Try
    End Function

    '   OTRAS RETENCIONES 
    Public Function d_61_OTRAS_RETENCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Concept 61 uses the balance pattern of 55. c_01A_DIVISAS_EXTRANJERAS_ can also write its
        ' Cap1 and mark it captured, which routes it into the captured branch here.
        Try
            With mCONCEPTOS.Item("61")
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
                    If .IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item(CStr(61)), mSALDOS, "N")
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_61_OTRAS_RETENCIONES_ : " & ex.Message)
        End Try
    End Function

    '   CAJA DE AHORRO 
    Public Function d_62_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Savings fund, concept 62, uses the balance pattern of 55.
        Try
            With mCONCEPTOS.Item("62")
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
                    If .IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item(CStr(62)), mSALDOS, "N")
                    End If
                End If

                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_62_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '   PRESTAMO DE CAJA DE AHORRO 
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Savings-fund loan, concept 63, uses the balance pattern of 55.
        Try
            With mCONCEPTOS.Item("63")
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
                    '11 nov 2010 *****************************
                    If .IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item(CStr(63)), mSALDOS, "N")
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '   FONACOT 
    Public Function d_64_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Concept 64 uses the balance pattern of 55.
        Try
            With mCONCEPTOS.Item("64")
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
                    If .IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item(CStr(64)), mSALDOS, "N")
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_64_FONACOT_ : " & ex.Message)
        End Try
    End Function

    '   CREDITO (INFONAVIT)
    Public Function d_65_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Housing-credit deduction, concept 65. Captured: Cap1, or zero. When not captured,
        ' TipoCredito decides: 1 or 4 is a percentage of SueldoIntegrado over paid days, 2 is a
        ' fixed monthly amount prorated by days of the month, and 3 is a number of minimum wages
        ' prorated over the two-month block. Any other credit type leaves Total as is. When
        ' IsBimestreInicio is True, a positive amount also gets PolizaSeguroInfonavit added.
        Try
            With mCONCEPTOS
                With mPERIODO
                    Dim DiasBim As Integer
                    Dim Dias As Integer
                    Dim DVIG As Double
                    Dim FechaMayo98 As Date
                    Dim Info As Double = 0
                    Dim SalariosMinimos As Double
                    Dim RangoSalarial As Double
                    Dim drScalar() As DataRow

                    ' Days assigned to the two-month block: 59 when the period starts in month 1
                    ' or 2, 62 in month 7 or 8, and 61 in any other month.
                    If DateAndTime.Month(.FechaInicial) = 1 Or DateAndTime.Month(.FechaInicial) = 2 Then
                        DiasBim = 59
                    ElseIf DateAndTime.Month(.FechaInicial) = 7 Or DateAndTime.Month(.FechaInicial) = 8 Then
                        DiasBim = 62
                    Else
                        DiasBim = 61
                    End If

                    Dias = .Dias
                    Dias = 15
                    FechaMayo98 = New Date(1998, 1, 30)

                    If mCONCEPTOS.Item("65").Capturado Then
                        If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                            mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                        Else
                            mCONCEPTOS.Item("65").Total = 0
                        End If
                    Else
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            DVIG = mCONCEPTOS.Item("DVIG").Total
                            ' Credits granted on or before FechaMayo98 take the percentage from
                            ' gdtDESCUENTOsINFONAVIT according to the salary measured in minimum
                            ' wages; later credits use ValorCredito as the percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= FechaMayo98 Then
                                SalariosMinimos = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                ' Example: SDI 400 and minimum 100 give a range of 4, matched
                                ' where Rango_inferior < 4 ≤ Rango_superior. A ValorCredito of 20,
                                ' 25 or 30 selects the column of that name; any other value is
                                ' used directly. With no matching row Info stays zero.
                                RangoSalarial = mTRABAJADOR.SueldoIntegrado / SalariosMinimos
                                drScalar = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & RangoSalarial & " AND Rango_superior >= " & RangoSalarial)
                                If drScalar.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        Info = drScalar(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        Info = drScalar(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        Info = drScalar(0).Item("30%")
                                    Else
                                        Info = mTRABAJADOR.ValorCredito
                                    End If
                                End If

                                ' Percentage × SDI × paid days / 100. Example: 20% of 400 over 15
                                ' days gives 1200.
                                mCONCEPTOS.Item("65").Total = (((Info * (mTRABAJADOR.SueldoIntegrado * (DVIG + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total))) / 100))
                            Else
                                mCONCEPTOS.Item("65").Total = (((mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (DVIG + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total))) / 100))
                            End If
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Fixed monthly amount: ValorCredito / (days in month / paid days).
                            ' Example: 3000 in a 30-day month with 15 paid days gives 1500.
                            mCONCEPTOS.Item("65").Total = mTRABAJADOR.ValorCredito / (Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month) / (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total))
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            SalariosMinimos = gPARAMS02.SalarioMinimoDf
                            ' Minimum-wage credit: SalarioMinimoDf × ValorCredito × 2, spread over
                            ' the block's days. Example: minimum 100, ValorCredito 10, and 15 days
                            ' in a 61-day block give 2000 / (61 / 15) ≈ 491.80.
                            mCONCEPTOS.Item("65").Total = ((SalariosMinimos * (mTRABAJADOR.ValorCredito)) * 2) / (DiasBim / (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total))
                        End If


                        ' The insurance is added only when IsBimestreInicio is True and only to a
                        ' positive deduction.
                        If .IsBimestreInicio = True AndAlso mCONCEPTOS.Item("65").Total > 0 Then
                            mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Total + gPARAMS02.PolizaSeguroInfonavit
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    '   VALES DESPENSA
    'Obsoleta.
    Public Overridable Function d_68_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Concept 68 uses the balance pattern of 55.
        Try
            '"68": Sobregiro 
            With mCONCEPTOS.Item("68")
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
                    If .IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item(CStr(68)), mSALDOS, "N")
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_68_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    '   OTRAS DEDUCCIONES 
    Public Function d_69_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Other deductions, concept 69, use the balance pattern of 55.
        Try
            With mCONCEPTOS.Item("69")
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
                    If .IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item(CStr(69)), mSALDOS, "N")
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_69_OTRAS_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    '   CxC Empleados 
    Public Function d_70_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Employee receivables, concept 70, use the balance pattern of 55.
        Try
            With mCONCEPTOS.Item("70")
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
                    If .IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item(CStr(70)), mSALDOS, "N")
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_70_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    '   CxC Empleados Varias
    Public Function d_70A_DEDUCCIONES_VARIAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Concept 70A uses the balance pattern of 55 and is looked up by its text key.
        Try
            With mCONCEPTOS.Item("70A")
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
                    If .IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item("70A"), mSALDOS, "N")
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_70_DEDUCCIONES_VARIAS : " & ex.Message)
        End Try
    End Function

    '   DEVOLUCION FONDO DE AHORRO 
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Savings-fund return, concept 71. A nonzero Cap1 or a captured flag takes Cap1, even when
        ' it is zero; otherwise Cap2, then Cap3. Failing those, it is twice the year's 67
        ' accumulation, minus the 71 already returned this year, plus twice the current 67.
        ' Example: 67 annual 1000, 71 annual 0 and current 67 of 100 give 2200. A positive result
        ' is negated, so Total ends zero or negative.
        Try
            If mCONCEPTOS.Item("71").Cap1 <> 0 Or mCONCEPTOS.Item("71").Capturado Then
                mCONCEPTOS.Item("71").Total = mCONCEPTOS.Item("71").Cap1
            ElseIf mCONCEPTOS.Item("71").Cap2 <> 0 Then
                mCONCEPTOS.Item("71").Total = mCONCEPTOS.Item("71").Cap2
            ElseIf mCONCEPTOS.Item("71").Cap3 <> 0 Then
                mCONCEPTOS.Item("71").Total = mCONCEPTOS.Item("71").Cap3
            Else
                mCONCEPTOS.Item("71").Total = mACUMULADOS.Item("67").AcumuladoAnual * 2 - mACUMULADOS.Item("71").AcumuladoAnual
                mCONCEPTOS.Item("71").Total = mCONCEPTOS.Item("71").Total + (mCONCEPTOS.Item("67").Total * 2)

            End If

            If mCONCEPTOS.Item("71").Total > 0 Then
                mCONCEPTOS.Item("71").Total = mCONCEPTOS.Item("71").Total * -1
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '   PENSION ALIMITENTICIA 
    Public Function d_72_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Alimony, concept 72. Captured: Cap1. Otherwise the worker's kardex is loaded, and
        ' CLS_CONCEPTO.CalculaPensionAlimenticia receives the company, worker, payroll type,
        ' period, and the current PERC, 51, 51A and 52 totals. Those must already be computed, so
        ' this step runs after tax and social security.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("72").Capturado Then
                            mCONCEPTOS.Item("72").Total = mCONCEPTOS.Item("72").Cap1
                        Else
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS.Item("72").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave,
                                                       mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total,
                                                       mCONCEPTOS.Item("51").Total, mCONCEPTOS.Item("51A").Total,
                                                       mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_72_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    '   AJUSTES
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Carry-forward rounding: net pay plus AJUSTE_anterior is truncated, the fraction goes to
        ' AJUS and AJUS is added to DEDU. Cash workers adjust TOTA and all others adjust CHEQ.
        ' Example: TOTA 1234.56 with 0.30 carried gives 1234.86, so TOTA becomes 1234 and AJUS
        ' 0.86.
        Try
            With mCONCEPTOS
                Dim Entero As Integer
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate drops the fraction toward zero, so a net of −5.40 gives −5
                    ' and AJUS −0.40.
                    Entero = Decimal.Truncate(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - Entero
                    .Item("TOTA").Total = Entero
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                Else
                    Entero = Decimal.Truncate(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - Entero
                    .Item("CHEQ").Total = Entero
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay to whole units: cash workers round TOTA, others CHEQ. The difference, rounded
    ''' to cents, goes to REDO and is added to DEDU. Math.Round rounds halves to even, so 1234.50
    ''' becomes 1234 with REDO 0.50, and 1235.50 becomes 1236 with REDO −0.50.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim Entero, redondeo As Double

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Entero = System.Math.Round(.Item("TOTA").Total, 0)
                    redondeo = .Item("TOTA").Total - Entero
                    redondeo = System.Math.Round(redondeo, 2)
                    .Item("REDO").Total = redondeo
                    .Item("TOTA").Total = Entero
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
                Else
                    Entero = System.Math.Round(.Item("CHEQ").Total, 0)
                    redondeo = .Item("CHEQ").Total - Entero
                    redondeo = System.Math.Round(redondeo, 2)
                    .Item("REDO").Total = redondeo
                    .Item("CHEQ").Total = Entero
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    '   Previsión Social
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Social welfare, concept 49, totals the concepts listed in
        ' gPARAMS02.ConceptosPrevisionSocial. It exempts up to minimum wage × paid days,
        ' truncated, and adds the excess to PGR1. Example: minimum 100 and 15 days give 1500, so a
        ' total of 2000 splits into 1500 exempt and 500 taxable.
        Dim mprev As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim Dias As Integer
                        Dim SalarioMin, DiasSalMinimo, InjPrevSocial As Double

                        ' Dias is Integer, so fractional day totals are rounded on assignment.
                        Dias = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                        SalarioMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        DiasSalMinimo = SalarioMin * Dias
                        ' Truncation drops the cents of the cap: 100.5 × 15 = 1507.5 gives 1507.
                        DiasSalMinimo = Decimal.Truncate(CDec(DiasSalMinimo))

                        ' The listed totals are added onto 49's existing Total, which is not reset
                        ' here.
                        For Each mprev In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += .Item(mprev).Total
                        Next

                        ' EX49 is overwritten, replacing any value p_45_VALES_DESPENSA_ stored
                        ' there.
                        InjPrevSocial = IIf(.Item("49").Total <= DiasSalMinimo, .Item("49").Total, DiasSalMinimo)
                        .Item("EX49").Total = InjPrevSocial
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("49").Total - .Item("EX49").Total)
                        .Item("49").Exento = InjPrevSocial
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation days, DIAS: a captured Cap1 when nonzero; when not captured, the worker's
    ''' DiasVacaciones when positive. In every other case DIAS keeps its prior Total. This must run
    ''' before c_DVIG_DIAS_TRABAJADOR_, which subtracts it.
    ''' </summary>
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Dias As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        'Aqui se puede capturar directamente los dias de vacaciones o dejar que el sistema los calcule.
                        If .Item("DIAS").Capturado Then
                            'Días de vacaciones
                            If .Item("DIAS").Cap1 <> 0 Then .Item("DIAS").Total = .Item("DIAS").Cap1

                        Else
                            'Días de vacaciones
                            Dias = mTRABAJADOR.DiasVacaciones
                            If Dias > 0 Then .Item("DIAS").Total = Dias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

    '   DIAS VIGENTES 
    Public Overridable Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Worked days, DVIG: captured Cap1, or zero; when not captured, DiasTrabajados minus
        ' vacation days, floored at zero (15 − 3 = 12). Later steps (absences, incapacity, p_01,
        ' p_04) adjust or overwrite it, so the call order matters.
        Dim Dias As Integer = 0
        Dim DiasDescanso As Integer = 0

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Capturado Then
                            If .Item("DVIG").Cap1 <> 0 Then
                                .Item("DVIG").Total = .Item("DVIG").Cap1
                            Else
                                .Item("DVIG").Total = 0
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DIAS").Total
                            If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '   DIAS DE AUSENTISMO 
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Absence days, DAUS. A captured or nonzero Cap1 is added to the worker's DiasAusentismo,
        ' and only the Cap1 part is taken off DVIG. There is no floor, so DVIG can go negative.
        ' Example: Cap1 2, DiasAusentismo 1 and DVIG 12 give DAUS 3 and DVIG 10.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total = .Item("DVIG").Total - .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    '   DIAS DE DESCANSO 
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Rest days, DDESC, copied from the worker without checks.
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    '   DIAS DE INCAPACIDAD 
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Incapacity days, DINCAP, follow the same rule as DAUS, except that the worker's
        ' DiasIncapacidad is used only when nothing was captured. A captured Cap1 replaces it and
        ' is taken off DVIG.
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total = .Item("DVIG").Total - .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    '   PERCEPCIONES 
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Total earnings, PERC, rebuilt from zero as the sum of every concept with TipoConcepto
        ' 'P' and Totaliza set. It is called again after the deductions, so late changes to
        ' earnings are counted.
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Totaliza = True) Then
                    mCONCEPTOS.Item("PERC").Total = mCONCEPTOS.Item("PERC").Total + mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    '   DEDUCCIONES 
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Total deductions, DEDU, rebuilt from zero over 'D' concepts with Totaliza set.
        ' d_AJUS_AJUSTES_ and d_REDO_REDONDEO_ add to it afterwards.
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "D") And (mCONCEPTO.Totaliza = True) Then
                    mCONCEPTOS.Item("DEDU").Total = mCONCEPTOS.Item("DEDU").Total + mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    '    CHEQUES O NOMINA ELECTRONICA PARA CORPORATIVO  
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Net pay for card or cheque payment: CHEQ = PERC − DEDU. The comparison ignores case and
        ' surrounding spaces. A TipoPago other than TARJETA, CHEQUE or EFECTIVO sets neither CHEQ
        ' nor TOTA.
        Try
            'CHEQUE O NOMINA ELECTRONICA 
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
                UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    '   CHEQUE O NOMINA ELECTRONICA PARA CORPORATIVO  
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' CHEQ1 for card or cheque workers is PERC minus only 51, 59, 65 and REDO, not the full
        ' DEDU.
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
                UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    '   EFECTIVO CORPORATIVO 
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Cash net pay, TOTA = PERC − DEDU, set only for TipoPago EFECTIVO.
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    '   EXENTOS DE NOMINA 
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' EXEN is rebuilt as the plain sum of every concept's Exento, whatever its type or
        ' Totaliza flag. This overwrites the EXEN increments made by the earning methods.
        Try
            Dim Exentos As Double = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Exentos += mCONCEPTO.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = Exentos
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    '   PERCEPCIONES GRAVADAS
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Rebuilds the taxable bases from each concept's Gravado by Reglamento: 80 into PGR1, 86
        ' into PGR2 and 79 into PGR3. Concepts with other Reglamento values are ignored. This
        ' replaces the running PGR1 and PGR2 built by the earning methods, so in
        ' ProcesarCalculoNomina the tax steps see only these sums.
        Try
            Dim Gravado80, Gravado86, Gravado79 As Double
            Gravado80 = 0
            Gravado86 = 0
            Gravado79 = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        Gravado80 += mCONCEPTO.Gravado
                    Case 86
                        Gravado86 += mCONCEPTO.Gravado
                    Case 79
                        Gravado79 += mCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = Gravado80
            mCONCEPTOS.Item("PGR2").Total = Gravado86
            mCONCEPTOS.Item("PGR3").Total = Gravado79
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    '   DOS POR CIENTO SOBRE NOMINA
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Payroll tax, 2%SN. Each key gets a comma appended and is searched in
        ' gPARAMS02.Conceptos2pSn with InStr, so the list must hold keys followed by commas, and a
        ' key contained in a longer one also matches. Only nonzero 'P' concepts with Totaliza set
        ' count, each multiplied by gPARAMS02._2PorcientoSobreNomina. Example: a rate of 0.02 over
        ' 10000 gives 200.
        Try
            Dim Conceptos As String
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Conceptos = mCONCEPTO.Clave.Trim & ","
                If InStr(gPARAMS02.Conceptos2pSn, Conceptos) And
                    mCONCEPTO.TipoConcepto.Trim = "P" And
                    mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    '   Vuelve Nulo Todos los valores si el Trabajador esta de incapacitado 
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' For workers who are not to be calculated, the day counts are copied from the worker and
        ' the net pay field for their payment type is zeroed. CHEQ is zeroed for card or cheque,
        ' and TOTA for every other TipoPago. All other concepts keep whatever they hold.
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DIAS").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            'CHEQUE O NOMINA ELECTRONICA 
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
                            UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    '   DIVISA EXTRANJERA 
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Foreign-currency pay, concept 01A, runs only when one of its Caps is nonzero. With Cap1
        ' and Cap2 both nonzero, Total = Cap1 × gPARAMS02.TipoCambio; otherwise a nonzero Cap3 is
        ' the amount. Half of it becomes SalariosExentosQtna, which drives retention 61 and
        ' adjustment 50. Computed values are written back as captured Caps and recorded with
        ' InsertIncidencia.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim Dias As Integer
                        Dim SalariosExentosQtna, SalarioAcumulado As Double

                        Dias = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                        SalarioAcumulado = mCONCEPTOS.Item("50").Total
                        'CUALQUIER CONCEPTO QUE SEA DE PAGO EN EXTRANJERO, SE VUELVE INDIVIDUAL Y TODA SU CAPTURA SE HACE USANDO 
                        If mCONCEPTOS.Item("01A").Cap1 <> 0 Or mCONCEPTOS.Item("01A").Cap2 <> 0 Or mCONCEPTOS.Item("01A").Cap3 <> 0 Then
                            ' Cap1 alone, or Cap2 alone without Cap3, matches neither branch:
                            ' Total keeps its value and the half stays zero.
                            If mCONCEPTOS.Item("01A").Cap1 <> 0 AndAlso mCONCEPTOS.Item("01A").Cap2 <> 0 Then
                                .Item("01A").Total = mCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                                SalariosExentosQtna = mCONCEPTOS.Item("01A").Total / 2
                            ElseIf (mCONCEPTOS.Item("01A").Cap3 <> 0) Then
                                .Item("01A").Total = (mCONCEPTOS.Item("01A").Cap3)
                                SalariosExentosQtna = mCONCEPTOS.Item("01A").Total / 2
                            End If

                            If mCONCEPTOS.Item("61").Cap1 <> 0 Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap1
                            ElseIf mCONCEPTOS.Item("61").Cap2 <> 0 Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap2
                            ElseIf mCONCEPTOS.Item("61").Cap3 <> 0 Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap3
                            Else
                                ' When not captured, 61 = half minus 65A. Example: Cap1 1000 and
                                ' TipoCambio 20 give Total 20000 and half 10000; with 65A at 500,
                                ' 61 = 9500. Cap1 and Capturado are set, so
                                ' d_61_OTRAS_RETENCIONES_ later takes its captured branch and
                                ' keeps this value.
                                mCONCEPTOS.Item("61").Total = SalariosExentosQtna - mCONCEPTOS.Item("65A").Total
                                mCONCEPTOS.Item("61").Cap1 = mCONCEPTOS.Item("61").Total
                                mCONCEPTOS.Item("61").Capturado = True
                                mCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            ' Concept 50 is reduced by CHEQ. A nonzero 50.Cap1 is lowered by CHEQ;
                            ' otherwise 50 = 61 − CHEQ (9500 − 3000 = 6500) and is stored as
                            ' captured. Cap2 or Cap3 are taken unchanged as the amount.
                            If mCONCEPTOS.Item("50").Cap1 <> 0 Then
                                mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1
                                mCONCEPTOS.Item("50").Capturado = True
                                mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf mCONCEPTOS.Item("50").Cap2 <> 0 Then
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap2
                            ElseIf mCONCEPTOS.Item("50").Cap3 <> 0 Then
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap3
                            Else
                                mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("61").Total - mCONCEPTOS.Item("CHEQ").Total
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1
                                mCONCEPTOS.Item("50").Capturado = True
                                mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    '   PROYECTO "IETU" 
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                    'Salario Devengado en el mes (Importe total dvig + importe total din

                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Employer social-security provision, PIMSP, with two of its parts also stored in PROIV and
    ''' PROCV. Rates come from the newest dbPORCIMSS row, and the work-risk rate for each worker
    ''' from gdtREgPATRONALES (zero without a row). The fixed, excess, in-kind and risk-fee parts
    ''' use period days less incapacity; the remaining parts also subtract absences.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS
                    'PREDEFINIDA
                    ' 0.7% PATRON 
                    'SOBRE EL SALARIO MINIMO GENERAL ELEVADO AL MES
                    ' 0.4% ES ENFERMEDAD Y MATERNIDAD 
                    'SOBRE LA DIFERENCIA ENTRE EL SALARIO BASE DE COTIZACION Y TRES VECES SALARIO MINIMO 
                    'INVALIDEZ Y VIDA PATRONAL EN EXCEDENTE 
                    'SE CALCULA: SOBRE EL SALARIO BASE DE COTIZACION  EN TODOS LOS CASOS  

                    Dim PrimaSAR As Double
                    Dim DiasAusentismo, AusentismoDias As Integer
                    Dim PrimaFechaflash As Double

                    Dim Prima01, Prima02, Prima03, Prima04, Prima05 As Double
                    Dim Prima06, Prima021, Prima061 As Double

                    Dim rsRiesgo As Double
                    ' SalarioM is SalarioMinimoDf; its 3× and 25× multiples set the excess
                    ' threshold and the salary cap test.
                    Dim SalarioM As Double = gPARAMS02.SalarioMinimoDf
                    Dim SalarioUMA As Double = SalarioM * 25  '// SE CALCULA CONTRA 365 PARA SACAR EL DIARIO 
                    Dim Excedente3VU As Double = SalarioM * 3

                    'SE BUSCA PRIMA ACTUAL / ACTUAL 
                    Dim drPRIMA_ACTUAL() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If drPRIMA_ACTUAL.Length > 0 Then
                        With drPRIMA_ACTUAL(0)
                            Prima01 = .Item("cfp")
                            Prima02 = .Item("cpp")
                            Prima03 = .Item("pdp")
                            Prima04 = .Item("crpp")
                            Prima05 = .Item("ivp")
                            Prima06 = .Item("guard")
                            PrimaFechaflash = .Item("ivst")
                            Prima021 = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                            Prima061 = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                            PrimaSAR = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)
                        End With
                    End If

                    ' Mind the names: DiasAusentismo holds DAUS (absences) and AusentismoDias
                    ' holds DINCAP (incapacity).
                    DiasAusentismo = .Item("DAUS").Total
                    AusentismoDias = .Item("DINCAP").Total

                    'Se agrega consulta del riesgo patronal
                    Dim drRiesgos() As DataRow
                    drRiesgos = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If drRiesgos.Length > 0 Then
                        rsRiesgo = drRiesgos(0).Item("RIESGO_TRABAJO")
                    Else
                        rsRiesgo = 0
                    End If

                    'CALCULO DE PRIMAS 
                    Dim CFP, CPP, PDP, CRPP As Double
                    Dim Aux01, Aux02, Aux03, Aux04, Aux05 As Double

                    ' Fixed employer fee on the minimum wage. Example: minimum 100, 15 days, no
                    ' incapacity and a 20% rate give 100 × 15 × 0.20 = 300.
                    CFP = SalarioM * (mPERIODO.Dias - AusentismoDias) * (Prima01 / 100) 'CUOTA FIJA PATRONAL 
                    ' The excess fee applies only to the part of SDI above three minimum wages.
                    ' Example: SDI 500, minimum 100, 15 days and a 1.1% rate give 200 × 15 × 0.011
                    ' = 33.
                    If mTRABAJADOR.SueldoIntegrado > Excedente3VU Then
                        CPP = (mTRABAJADOR.SueldoIntegrado - Excedente3VU) * (mPERIODO.Dias - AusentismoDias) * (Prima02 / 100) 'CUOTA EXCEDENTE PATRONAL 
                    Else
                        CPP = 0
                    End If
                    PDP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - AusentismoDias) * (Prima03 / 100) ' PRESTACIONES EN ESPECIE MAS DINERO 
                    CRPP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - AusentismoDias) * (Prima04 / 100) ' CUOTA DE RIESGOS DE TRABAJO 

                    'PATRONAL 
                    Aux01 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (AusentismoDias + DiasAusentismo)) * (rsRiesgo / 100)
                    ' The risk part (Aux01) applies the worker's rate over days net of incapacity
                    ' and absences. For Aux02 and, below, Aux04, the salary is the SDI, replaced
                    ' by minimum × ivst once the SDI reaches 25 minimum wages.
                    If mTRABAJADOR.SueldoIntegrado >= SalarioUMA Then
                        Aux02 = SalarioM * PrimaFechaflash * (mPERIODO.Dias - (AusentismoDias + DiasAusentismo)) * (Prima05 / 100)
                    Else
                        Aux02 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (AusentismoDias + DiasAusentismo)) * (Prima05 / 100)
                    End If

                    Aux03 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (AusentismoDias + DiasAusentismo)) * (Prima06 / 100)

                    If mTRABAJADOR.SueldoIntegrado >= SalarioUMA Then
                        Aux04 = SalarioM * PrimaFechaflash * (mPERIODO.Dias - (AusentismoDias + DiasAusentismo)) * (Prima061 / 100)
                        Aux05 = SalarioM * PrimaFechaflash * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * (PrimaSAR / 100)
                    Else
                        Aux04 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (AusentismoDias + DiasAusentismo)) * (Prima061 / 100)
                        Aux05 = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * (PrimaSAR / 100)
                    End If

                    .Item("PROIV").Total = Aux02
                    .Item("PROCV").Total = Aux04
                    ' PIMSP sums CFP, CPP, PDP, CRPP, Aux01, Aux02, Aux03 and Aux04; PROIV and
                    ' PROCV repeat Aux02 and Aux04.
                    .Item("PIMSP").Total = CFP + CPP + PDP + CRPP + Aux01 + Aux02 + Aux03 + Aux04

                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    '   PROVISION DIDAS DE INFONAVIT 
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Housing provision, PINFP: 5% of SueldoIntegrado over period days less absences. Example:
        ' SDI 400, 15 days and no absences give 300.
        Try
            Dim DiasAusentismo As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    DiasAusentismo = .Item("DAUS").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DiasAusentismo) * (5 / 100)
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    '   PROVISION DI AGUINALDO 
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Bonus provision, PROAG: dias_aguinaldo from dbTIPOSINTEGRACION by type and seniority,
        ' accrued per paid day. Seniority counts calendar-year boundaries from FechaIngreso to the
        ' period end, plus 1, with no FechaAlta fallback. Example: 15 bonus days, 15 paid days and
        ' SueldoDiario 400 give 15/365 × 15 × 400 ≈ 246.58. No table row gives zero.
        Try
            With mCONCEPTOS
                Dim Antig, Dias As Integer
                Dim DiasAguinaldo As Double

                Antig = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim drDiasDatosVac() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antig & "'")
                If drDiasDatosVac.Length > 0 Then
                    Dias = drDiasDatosVac(0).Item("dias_aguinaldo")
                    DiasAguinaldo = (Dias / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PROAG").Total = DiasAguinaldo
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    '   PROVISION DE PRIMA VACACIONES 
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Vacation-premium provision, PROPV: vacation days and premium percentage from the same
        ' table, with the same seniority rule. Example: 12 days, 25%, 15 paid days and
        ' SueldoDiario 400 give 12/365 × 15 × 400 × 0.25 ≈ 49.32.
        Try
            With mCONCEPTOS
                Dim Antig, Dias As Integer
                Dim Pje As Double
                Dim DiasPrima As Double

                Antig = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim drDiasDatosVac() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antig & "'")
                If drDiasDatosVac.Length > 0 Then
                    Dias = drDiasDatosVac(0).Item("dias_vacaciones")
                    Pje = drDiasDatosVac(0).Item("porcentaje_prima")

                    DiasPrima = (Dias / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (Pje / 100)
                End If

                .Item("PROPV").Total = DiasPrima
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    '   PROVISION DE VACACIONES 
    Public Function c_PROVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Vacation provision, PROVAC: the same as PROPV without the percentage; 12 days give about
        ' 197.26 in that example.
        Try
            With mCONCEPTOS
                Dim Antig, Dias As Integer
                Dim DiasVac As Double

                Antig = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim drDiasDatosVac() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antig & "'")
                If drDiasDatosVac.Length > 0 Then
                    'Días de vacaciones
                    Dias = drDiasDatosVac(0).Item("dias_vacaciones")
                    DiasVac = (Dias / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PROVAC").Total = DiasVac
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PROVAC_PROVISION_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    '   PROVISION DE SAR 
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Retirement provision, SAR: 2% of SueldoIntegrado over period days less absences;
        ' incapacity is not subtracted. Example: SDI 400 and 15 days give 120.
        Try
            With mCONCEPTOS
                Dim AusentismoDias As Integer
                Dim Cuota As Double

                AusentismoDias = .Item("DAUS").Total
                Cuota = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - AusentismoDias) * (2 / 100)

                .Item("SAR").Total = Cuota

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#Region "Métodos Privados"

#Region "PROCEDURE JERARQUICO"
    '   CALCULA EL UBICA MONTO DEL IMPUESTO POR SENDOS TIPOS DE REGLAMENTO 
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds a concept's taxable part, Total − Exento, to the base for its Reglamento: 80 to
        ' PGR1, 86 to PGR2 and 79 to PGR3. Other values add nothing.
        Try

            Select Case mCONCEPTO.Reglamento()
                Case 80         '// CALCULO DE ISR 
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86         '// AGUINALDO O TIEMPO EXTRA 
                    mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total = mCONCEPTOS.Item("PGR3").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message())
        End Try
    End Sub

    '   MANEJA SALDOS Y DEDUCCIONES 
    Protected Sub fnSALDOsDEDUCCIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' For every balance-managed concept: when captured, Cap1 if it is positive, otherwise
        ' zero; when not captured, CalculaSaldoConcepto, passing the inverse of IsRestaSaldo as
        ' its third argument.
        Try
            'Este procedimiento solo debe trabajar con conceptos que manejen saldo.

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.IsManejaSaldo Then
                    '20 Octubre 2010************************
                    If mCONCEPTO.Capturado Then
                        ' The test is strictly positive, so a negative captured Cap1 is treated as
                        ' zero.
                        If mCONCEPTO.Cap1 > 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        Call CalculaSaldoConcepto(mCONCEPTO, mSALDOS, Not mCONCEPTO.IsRestaSaldo)
                    End If

                    '20 Octubre 2010************************
                End If
            Next

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_HYATTrm.fnSALDOsDEDUCCIONES : " & ex.Message())
        End Try
    End Sub

    '   APLICA EL SALDO DE LAS DEDUCCIONES 
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        ' Sets every deduction ('D', compared case-insensitively). When captured, the Caps apply
        ' in order, otherwise zero. When not captured and balance-managed, the balance routine
        ' runs with Operacion, but only when AplicaSaldos is True. Exento and Gravado of every
        ' deduction are zeroed. ProcesarCalculoNomina calls this after the PERC, EXEN and PGR sums
        ' and before tax, with True and 'N'.
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado() Then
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
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message())
        End Try
    End Sub
#End Region

#Region "METODOS NUEVOS TESORERIA"
    Public Function Get_No_Primas_(ByVal clave_trabajador As String) As Object

        Dim cmdSql As SqlCommand
        Dim cnnSql As SqlConnection
        Dim daSql As SqlDataAdapter

        Dim dtResultados As New DataTable

        Dim db_resultados As Double
        Try

            cnnSql = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnSql.Open()
            cmdSql = New SqlCommand
            cmdSql.Connection = cnnSql
            ' CommandTimeout is in seconds, so 30000 allows about eight hours.
            cmdSql.CommandTimeout = 30000
            cmdSql.CommandType = CommandType.StoredProcedure
            cmdSql.CommandText = "sp_CAL_Get_No_Prima_"
            cmdSql.Parameters.Add("@clave_trabajador", clave_trabajador)

            daSql = New SqlDataAdapter(cmdSql)
            daSql.Fill(dtResultados)


            If dtResultados.Rows.Count > 0 Then
                ' Only the first row is read; any further rows are ignored.
                db_resultados = dtResultados.Rows(0).Item("cap1")
            End If


            Return db_resultados
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Get_No_Primas_: " & ex.Message)
        Finally
            If daSql IsNot Nothing Then daSql.Dispose()
            If cmdSql IsNot Nothing Then cmdSql.Dispose()
            If cnnSql IsNot Nothing Then cnnSql.Dispose()
        End Try
    End Function

#End Region

#End Region

#Region "Métodos Sobre Cargados"

    ''' <summary>
    ''' Full regular-payroll sequence for one worker. Workers with CalcularNomina False skip it and
    ''' only get c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        Try

            '   calculo para trabajadores activos 
            If mTRABAJADOR.CalcularNomina = True Then
                ' Order: DIAS, then DVIG (which needs DIAS), then DAUS and DINCAP (both subtract
                ' from DVIG), then earnings 01 to 45. Most earnings read DVIG or DIAS, 21 reads
                ' 20, and 45 comes after 41. PERC, EXEN and PGR1 are then rebuilt from the split
                ' fields, and fnAplicaSaldoSyDeducciones settles the balance deductions, all
                ' before tax.
                With Me

                    '##### CALCULAMOS Y AFECTAMOS A DIAS PARA EL RESTO DE CALCULOS 
                    'SE INDICA LA COLECCION DE CONCEPTOS QUE NO SE BASEN EN OTRO CALCULO PREVIO DE NÓMINA
                    .c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   DIAS VIGENTES
                    .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '   CALCULAMOS 
                    '   DIAS DE AUSENTISMO
                    .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CALCULAMOS 
                    '   DIAS DE DESCANSO
                    .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CALCULAMOS 
                    '   DIAS DE INCAPACIDAD
                    .c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '##### PERCEPCIONES GRAVADAS (del 01 al 48)

                    '   CONCEPTO 1
                    .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 3
                    .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 4
                    .p_04_CLAUSULA_26_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 5
                    .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 6
                    .p_06_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 7
                    .p_07_PREST_ACUERDO_ART5_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 10
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    '   CONCEPTO 12
                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 13
                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 14
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 15
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 16
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 19
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 20
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 21
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    '   CONCEPTO 22
                    .p_22_PREMIO_PRODUCCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 27
                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 29
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 30
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    '   CONCEPTO 31
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 41
                    .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 45
                    .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '##### CALCULAMOS TOTAL DE PERCEPCIONES Y EXENTOS, PARA DEDUCCIONES DEPENDIENTES 
                    'CONCEPTO "PERC"
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'CONCEPTO "EXEN"
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'CONCEPTO "PGR1"
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '### IMPORTANTE CAMBIO DE 18 A 19 DE MARZO, ANTES DE ISPT SE HACE LAS DEDUCCIONES QUE NO AFECTAN 
                    'AL ISPT. AQUI SE APLICA EL CONCEPTO POR SALDOS . lA OPERACION DE LOS SALDOS SINGNIFICA UN DESCUENTO EN LOS 
                    'SALDOS 

                    '### IMPORTANTE CAMBIO DE 9 Ab1RIL 2010. SE INDICA AL PROCEDMIENTO OPRERARI DESCUENTO DE SALDS 

                    Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    '##### CALCULAMOS ISPT (51 Y 51A)
                    'Cambios para nueva tabla de ISR.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Tabla_Ispt '99' selects the monthly-base calculation with annual data;
                        ' any other value selects the table-driven one.
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' 51B, 51C and 51D follow the main tax because they read 30, 21, 48, 04, EX30,
                    ' EX21 and PGR3, all set above. After them come social security, union dues,
                    ' cafeteria (which reads 41), balance deductions, housing credit and alimony
                    ' (which reads 51, 51A and 52). Then come PERC and DEDU again, net pay,
                    ' payroll tax and the provisions.
                    .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '##### CALCULAMOS LAS DEDUCCIONES (51C, 52, 60 A 70)

                    '   CONCEPTO "52"
                    .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "53"
                    .d_53_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO 53A"
                    .d_53A_INSCRIPCION_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    '   CONCEPTO "54"
                    .d_54_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "55"
                    .d_55_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "60"
                    .d_60_PRESTAMO_PERSONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "61"
                    .d_61_OTRAS_RETENCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "62"
                    .d_62_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "63"
                    .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "64"
                    .d_64_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "65"
                    .d_65_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "69"
                    .d_69_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "70": 
                    .d_70_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "70A": 
                    .d_70A_DEDUCCIONES_VARIAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    '   CONCEPTO "72" 
                    .d_72_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    '   CONCEPTO "PERC" (total de percepciones)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO "Total total de deducciones"
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '   CONCEPTO "CHEQ"
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO "Total a PAGAR EN EFECTIVO"
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 2%sobrenomina
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '20 nov 2017 IETU
                    .c_IETU(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '   Provision de IMSS
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   Provision de infonavit 
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   Provision de aguinaldo
                    .c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   Provision de prima vacacional
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' PROVAC and SAR close the sequence; like the other provisions they read day
                    ' counts and salaries only, not net pay.
                    .c_PROVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                '   PARA TRABAJADORES INCAPACITADOS 
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_HYATTrm.ProcesarCalculoNomina : " & ex.Message())
        End Try

    End Sub

    '   CONSIDERAR QUE LAS LIQUIDACIONES SE HACE TODO MES 
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        ' Bonus run: only 30 is computed, followed by the sums, the monthly-base tax (regardless
        ' of Tabla_Ispt), 51B and 51C, the totals, net pay and payroll tax. All other concepts
        ' keep whatever values they arrived with.
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                With Me

                    '   CONCEPTO "30"
                    'El cálculo del aguinaldo se contempla proporcional a los días trabajados.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    ' ############ CONCEPTO "PERC" Y EXENTOS PARA TRAER DEPENDIENTES 
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'CONCEPTO EXENTOS DE NOMINA
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'CONCEPTO "PGR1"
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' ############ CALCULAMOS ISPT (51 Y 51A)
                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    ' 51B picks up the concept 30 and EX30 just computed when 30's Reglamento is
                    ' 86.
                    .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    '   CONCEPTO "PERC" (total de percepciones)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO "Total total de deducciones"
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '   CONCEPTO "CHEQ"
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO "Total a PAGAR EN EFECTIVO"
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 2%sobrenomina
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                '   PARA TRABAJADORES INCAPACITADOS 
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_HYATTrm.ProcesarCalculoAguinaldo : " & ex.Message())
        End Try

    End Sub

    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

    End Sub

    ''' <summary>
    ''' Profit-sharing run: 04 is computed first, which also replaces DVIG and PGR1, then PERC and
    ''' EXEN, and the special Reglamento tax writes 51. c_PGR1_PERCEPCION_GRAVADA_ is not called, so
    ''' PGR1 keeps the value p_04 assigned. Net pay and payroll tax follow.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    '################ PRECALCULO DE PERCEPCIONES 
                    '   CONCEPTO 4 CLAUSULA DE ULTAMA FECHA DE LIQUIDACION 
                    .p_04_CLAUSULA_26_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '   CONCEPTO "PERC" Y EXENTOS PARA TRAER DEPENDIENTES 
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'CONCEPTO EXENTOS DE NOMINA
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '   CONCEPTO "51" FORMULA POR REGLAMENTO ESPECIAL 
                    .d_51B_REGLAMENTO_86_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                    '   CONCEPTO "PERC" (total de percepciones)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO "Total total de deducciones"
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '   CONCEPTO "CHEQ"
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO "Total a PAGAR EN EFECTIVO"
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '   CONCEPTO 2%sobrenomina
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                '   PARA TRABAJADORES INCAPACITADOS 
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_HYATTrm.ProcesarCalculoPTU : " & ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' The special-period run only recomputes the sums and CHEQ from concepts already filled. TOTA
    ''' is not recalculated, and a worker with CalcularNomina False is left untouched.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    '   CONCEPTO "PERC" (total de percepciones)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'CONCEPTO EXENTOS DE NOMINA
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'CONCEPTO "PGR1"
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '   CONCEPTO "Total total de deducciones"
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '   CONCEPTO "CHEQ"
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message())
        End Try
    End Sub
#End Region

End Class
