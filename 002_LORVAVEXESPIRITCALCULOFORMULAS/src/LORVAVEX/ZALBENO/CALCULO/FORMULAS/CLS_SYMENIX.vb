' Computes one worker's payroll for a period by filling the totals of a concept collection keyed
' by text, such as 01, DVIG or PGR1: day counts first, then earnings with their exempt and taxable
' split, then tax and other deductions, then employer provisions and net pay. Each step reads and
' writes concepts through mCONCEPTOS.Item(key), and a concept flagged Capturado or carrying a
' nonzero Cap1, Cap2 or Cap3 usually takes that captured figure instead of the formula. Later
' steps read totals written by earlier ones: the DVIG, DVAC and DPEND day counts feed the wage,
' savings, voucher and tax formulas, and PGR1 feeds the tax step, so the call order in the
' ProcesarCalculo entry points matters. Rates and limits come from the shared gPARAMS02
' parameters, GetSalarioMinimo_ and the dbTIPOSINTEGRACION and dbPORCIMSS tables. The methods
' catch their own exceptions and show the message in a MessageBox, so a failing step leaves its
' totals part-way and the run goes on with the next step.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' Implements I_FORMULARIO, whose ProcesarCalculo members are the entry points. The p_, d_ and c_
''' functions are declared As Object but never return a value; they work only by changing the
''' concept objects passed in, and each one assumes the keys it reads exist in the collection.
''' </summary>
Public Class CLS_SYMENIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Wage, concept 01. With a capture, a nonzero Cap1 is a day count that also replaces the DVIG
    ''' total, and a nonzero Cap2 alone is taken as the amount; a capture with neither pays 0.
    ''' Without a capture, the DVIG total set by c_DVIG_DIAS_TRABAJADOS_ is used and copied into
    ''' Cap1. Example: DVIG 15 and SueldoDiario 400 give 6000, all of it taxable.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("01").Capturado Then
                        ' A numeric value used as an If condition is true when it is nonzero, so a
                        ' Cap1 of 0 falls through to the Cap2 test; this rule applies to every Cap
                        ' test in the class.
                        If .Item("01").Cap1 Then
                            ' Overwriting DVIG here changes the day base seen by later steps such
                            ' as p_42_FONDO_AHORRO_, p_45_VALES_DESPENSA_, d_51_ISPT_ and the
                            ' provisions. This step therefore has to run after the day-count
                            ' methods and before those steps.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                    End If
                    ' Wage has no exempt part. Setting Exento to 0 makes Gravado equal Total, and
                    ' c_PGR1_PERCEPCION_GRAVADA_ later sums that Gravado by Reglamento.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' This running addition to PGR1 is replaced later, when
                    ' c_PGR1_PERCEPCION_GRAVADA_ sets PGR1 afresh from every concept's Gravado.
                    ' The same holds for the PGR1, PGR2 and EXEN additions in the other earning
                    ' methods.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            ' The error is shown to the user and then swallowed, so the payroll run continues with
            ' this concept's fields left as far as they got.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day pay, concept 02: DiasDescanso times SueldoDiario, so 2 days at 400 give 800. It is
    ''' Overridable, so a derived formulary can substitute its own rule. Unlike most earnings here,
    ''' it does not set Exento or Gravado and adds nothing to PGR1.
    ''' </summary>
    Public Overridable Function p_02_SEPTIMO_DIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim Dias As Integer             '--- Dias entre el rango de Fechas
                    Dim nDias As Integer = 0        '--- Dias Domingo entre el rango de fechas
                    Dim dFechaFinTemp As Date       '--- FechaFIn-temporal para el Periodo de pruebas

                    With mPERIODO
                        Dias = DateDiff(DateInterval.Day, .FechaInicial, .FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                        dFechaFinTemp = .FechaInicial            'Pongo a fechaFin el Valor de Fechinicial para despues ir sumando dias
                        For i As Integer = 0 To Dias
                            dFechaFinTemp = dFechaFinTemp.AddDays(1)               'Le agrego un dia al inicial
                            If dFechaFinTemp.DayOfWeek = DayOfWeek.Sunday Then
                                nDias += 1
                            End If
                        Next
                    End With
                    .Item("02").Total = mTRABAJADOR.DiasDescanso * mTRABAJADOR.SueldoDiario
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SEPTIMO_DIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Commission, concept 03. A captured nonzero Cap1 becomes the amount. In every other case the
    ''' Total already loaded on the concept is kept, and that Total is still added to PGR1 and
    ''' treated as fully taxable.
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("03").Capturado Then
                    If .Item("03").Cap1 Then
                        .Item("03").Total = .Item("03").Cap1
                    End If
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extra rooms, concept 04: a captured Cap1 count times gPARAMS02.CuartosExtras, so 3 units at
    ''' a rate of 150 give 450. Without a captured nonzero Cap1 the loaded Total is kept, and either
    ''' way the amount is fully taxable.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If

                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pending days. A captured nonzero Cap1 on DPEND becomes the DPEND total, is mirrored into the
    ''' Cap1 of 05, and is paid at SueldoDiario: 4 days at 400 give 1600. p_42_FONDO_AHORRO_ and
    ''' p_45_VALES_DESPENSA_ later reuse the 05 total as a base, getting the day count back by
    ''' dividing it by SueldoDiario.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("d_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime. Sums every CLS_TIEMPoEXTRA entry into one accumulator. Hours up to 18 are paid
    ''' double through SUB_HORAS_EXTRAS_DOBLES_P_ and hours above 18 triple through
    ''' SUB_HORAS_EXTRAS_TRIPLES_01_. Holiday and rest days go through SUB_FESTIVO_ and
    ''' SUB_DESCANSO_. Each helper returns the amount, exempt part and taxable part at indexes 0, 1
    ''' and 2, which are added to the concept (10, 11, 17 or 18), its EX concept and PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Checked before the Try, so a missing hours collection skips overtime entirely and leaves
        ' 10, 11, 17 and 18 exactly as loaded.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mCONCEPTOS
                Dim PrimasSemanasExtras As Double

                ' Only 10, EX10, 11 and BIMS are zeroed. 17, 18 and the Cap1 counts of 10, 17 and
                ' 18 are added to below, so they build on whatever they held on entry.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0

                Dim mTiempoExtra As New CLS_TIEMPoEXTRA
                ' Adds up the current, previous and combined counts over all entries. ClavePeriodo
                ' and Semana end up holding the last entry's values.
                For Each item As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                    With item
                        mTiempoExtra.DescansoActuales += .DescansoActuales
                        mTiempoExtra.DescansoAnteriores += .DescansoAnteriores
                        mTiempoExtra.DescansoTotal += .DescansoTotal


                        mTiempoExtra.FestivoActual += .FestivoActual
                        mTiempoExtra.FestivoAnteriores += .FestivoAnteriores
                        mTiempoExtra.FestivoTotal += .FestivoTotal


                        mTiempoExtra.HorasExtraActuales += .HorasExtraActuales

                        mTiempoExtra.HorasExtraAnteriores += .HorasExtraAnteriores
                        mTiempoExtra.HorasExtraTotales += .HorasExtraTotales

                        mTiempoExtra.ClavePeriodo = .ClavePeriodo
                        ' Counts how often Semana changes from one entry to the next, starting
                        ' from the accumulator's own initial Semana. For weeks 10, 10, 11, this
                        ' adds one at the first entry when 10 differs from that initial value,
                        ' none at the second, and one at the third.
                        mTiempoExtra.Total += VB.IIf(mTiempoExtra.Semana <> .Semana, 1, 0)
                        mTiempoExtra.Semana = .Semana
                    End With
                Next
                Dim IMSS As Double
                Dim Porcentaje As Double
                Dim Triple As Double
                Dim Primas As Double
                Dim Horas As Double
                Dim MontoAnterior As Double
                Dim mDobles() As Double
                Dim mTriples() As Double
                Dim mFestivo() As Double
                Dim mDescanso() As Double

                '-----------------------------------------------------------------------------------------
                '--------- Asignacion de Calculos.
                '-----------------------------------------------------------------------------------------


                Dim CUOTA As Double = 18
                MontoAnterior = 0
                ' Any week change doubles the exempt multiplier handed to the helpers: with
                ' Porcentaje 2 the exempt cap becomes JE * 5 * 2, against JE * 5 * 1 when there
                ' was no change.
                Porcentaje = IIf(mTiempoExtra.Total > 0, 2, 1)
                ' Total is reset because above it served only as the week-change counter.
                mTiempoExtra.Total = 0

                ' Chooses between the current-period fields (HorasExtraActuales, FestivoActual,
                ' DescansoActuales) and the previous-period fields (the Anteriores ones),
                ' according to the accumulator's IsSemanaTrunca.
                If mTiempoExtra.IsSemanaTrunca = False Then
                    ' Example: 22 current hours at SueldoDiario 400 pay 18 hours double, 400 / 8 *
                    ' 2 * 18 = 1800, and 4 hours triple, 400 / 8 * 3 * 4 = 600.
                    If mTiempoExtra.HorasExtraActuales > CUOTA Then
                        Horas = CUOTA
                        mDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, Porcentaje)
                        ' Cap1 of 10 accumulates the hours paid double, so the hour count is kept
                        ' beside the amount.
                        .Item("10").Cap1 += Horas
                        .Item("10").Total += mDobles(0)
                        .Item("EX10").Total += mDobles(1)
                        .Item("PGR1").Total += mDobles(2)

                        ' Exento on 10 accumulates the exempt part, while Gravado is taken again
                        ' from the running Total, which keeps Gravado = Total - Exento.
                        .Item("10").Exento += mDobles(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        '-- Triples
                        Horas = mTiempoExtra.HorasExtraActuales - CUOTA
                        ' A nonzero Cap1 already on concept 11 replaces the computed triple-hour
                        ' count, and the count actually used is written back to Cap1.
                        If .Item("11").Cap1 Then Horas = .Item("11").Cap1

                        mTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                        .Item("11").Cap1 = Horas
                        .Item("11").Total += mTriples(0)
                        .Item("PGR1").Total += mTriples(2)
                        ' Triple time has no exempt part, so all of it is Gravado.
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else
                        ' At 18 hours or fewer, every hour is double time. Triple time is then
                        ' paid only when concept 11 arrives with a nonzero Cap1.
                        Horas = mTiempoExtra.HorasExtraActuales
                        mDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, Porcentaje)
                        .Item("10").Cap1 += Horas
                        .Item("10").Total += mDobles(0)
                        .Item("EX10").Total += mDobles(1)
                        .Item("PGR1").Total += mDobles(2)
                        .Item("10").Exento += mDobles(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        If .Item("11").Cap1 Then
                            '-- Triples

                            Horas = .Item("11").Cap1
                            mTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            .Item("11").Cap1 = Horas
                            .Item("11").Total += mTriples(0)
                            .Item("PGR1").Total += mTriples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If
                    End If
                    '-- Festivos.
                    Horas = mTiempoExtra.FestivoActual
                    ' Holiday days. SUB_FESTIVO_ ignores the Porcentaje passed here and sizes its
                    ' exempt cap from the holiday day count rounded up.
                    mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, mDobles(1), Porcentaje)
                    .Item("17").Cap1 += Horas
                    .Item("17").Total += mFestivo(0)
                    .Item("EX17").Total += mFestivo(1)
                    .Item("PGR1").Total += mFestivo(2)
                    .Item("17").Exento += mFestivo(1)
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    '-- Descanso.
                    Horas = mTiempoExtra.DescansoActuales
                    ' Rest days use Porcentaje as the exempt multiplier, like double time.
                    mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, mDobles(1) + mFestivo(1), Porcentaje)
                    .Item("18").Cap1 += Horas
                    .Item("18").Total += mDescanso(0)
                    .Item("EX18").Total += mDescanso(1)
                    .Item("PGR1").Total += mDescanso(2)
                    .Item("18").Exento += mDescanso(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                Else
                    '-- Propocionado
                    '-- Dobles
                    If mTiempoExtra.HorasExtraAnteriores > CUOTA Then
                        Horas = CUOTA
                        mDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, Porcentaje)
                        MontoAnterior = mDobles(0)
                        PrimasSemanasExtras = mDobles(1)
                        IMSS = mDobles(2)
                        mDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, PrimasSemanasExtras, Porcentaje)
                        .Item("10").Cap1 += Horas
                        .Item("10").Total += mDobles(0)
                        .Item("EX10").Total += mDobles(1)
                        .Item("PGR1").Total += mDobles(2)

                        '-- Triples
                        Horas = mTiempoExtra.HorasExtraAnteriores - CUOTA
                        mTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                        Triple = mTriples(0)
                        Primas = mTriples(1)
                        IMSS = mTriples(2)
                    Else
                        Horas = mTiempoExtra.HorasExtraAnteriores
                        mDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, Porcentaje)
                        MontoAnterior = mDobles(0)
                        PrimasSemanasExtras = mDobles(1)
                        IMSS = mDobles(2)
                        mDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, PrimasSemanasExtras, Porcentaje)
                        .Item("10").Cap1 += Horas
                        .Item("10").Total += mDobles(0)
                        .Item("EX10").Total += mDobles(1)
                        .Item("PGR1").Total += mDobles(2)
                    End If

                    '-- Festivos.
                    Horas = mTiempoExtra.FestivoAnteriores
                    mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, mDobles(1), Porcentaje)
                    MontoAnterior = mFestivo(0)
                    PrimasSemanasExtras = mFestivo(1)
                    IMSS = mFestivo(2)
                    mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, MontoAnterior, Porcentaje)
                    .Item("17").Cap1 += Horas
                    .Item("17").Total += mFestivo(0)
                    .Item("EX17").Total += mFestivo(1)
                    .Item("PGR1").Total += mFestivo(2)

                    '-- Descanso.
                    Horas = mTiempoExtra.DescansoAnteriores
                    mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, mDobles(1) + mFestivo(1), Porcentaje)
                    MontoAnterior = mDescanso(0)
                    PrimasSemanasExtras = mDescanso(1)
                    IMSS = mDescanso(2)
                    mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, MontoAnterior, Porcentaje)
                    .Item("18").Cap1 += Horas
                    .Item("18").Total += mDescanso(0)
                    .Item("EX18").Total += mDescanso(1)
                    .Item("PGR1").Total += mDescanso(2)
                End If
                ' EX10, EX17 and EX18 are added to EXEN. c_EXEN_EXENTOS_NOMINA_ later sets EXEN
                ' again from every concept's Exento.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple-time pay is SueldoDiario / 8 * 3 per hour, so 4 hours at 400 give 600. Index 0 holds
    ''' the amount and index 2 the same amount as taxable, while index 1, the exempt part, stays 0.
    ''' The array has four slots, 0 to 3, and zero or negative hours return it all zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal Horas As Double) As Double()
        '------ Calculo de Tiempo Extra Triple.
        Dim mREsultadoSub(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mREsultadoSub(0) = .SueldoDiario / 8 * 3 * Horas
                    mREsultadoSub(2) = mREsultadoSub(0)
                    mREsultadoSub(2) = mREsultadoSub(0)
                End If
                Return mREsultadoSub
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double-time pay is SueldoDiario / 8 * 2 per hour, split into an exempt part at index 1 and a
    ''' taxable part at index 2. A worker earning no more than JE per day gets everything exempt.
    ''' Otherwise half the amount is exempt, up to the cap JE * 5 * nExentos, and the rest is
    ''' taxable. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double, ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer) As Double()
        '------ Calculo de Tiempo Extra Doble.
        Dim mREsultadoSub(3) As Double
        Dim JE As Double
        Dim Exento As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    ' JE is whatever GetSalarioMinimo_ returns for this worker and period; it is
                    ' fetched only when there are hours to pay.
                    JE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Example with JE 100 and nExentos 1: the cap is 500. 18 hours at SueldoDiario
                    ' 400 give 1800; half is 900, which is above 500, so 500 is exempt and 1300
                    ' taxable.
                    Exento = JE * 5 * nExentos
                    mREsultadoSub(0) = .SueldoDiario / 8 * 2 * Horas
                    ' In this branch index 2 stays 0, so none of the amount is taxable.
                    If .SueldoDiario <= JE Then
                        mREsultadoSub(1) = mREsultadoSub(0)
                    ElseIf Not mREsultadoSub(0) / 2 > Exento Then
                        mREsultadoSub(1) = mREsultadoSub(0) / 2
                        mREsultadoSub(2) = mREsultadoSub(0) / 2
                    Else
                        mREsultadoSub(1) = Exento
                        mREsultadoSub(2) = mREsultadoSub(0) - Exento
                    End If
                End If
                Return mREsultadoSub
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is SueldoDiario * 2 per day, not per hour. It is split by the same three-way
    ''' rule as double time, using the cap JE * 5 * nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double, ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double) As Double()
        '------ Calculo de Tiempo Extra Dia de Descanso.
        Dim mREsultadoSub(3) As Double
        Dim JE As Double
        Dim Exento As Double
        Try
            With mTRABAJADOR

                If Dias > 0 Then
                    JE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Exento = JE * 5 * nExentos
                    ' Example: 1.5 days at 400 give 1200. With JE 100 and nExentos 2 the cap is
                    ' 1000; half the amount is 600, which fits, so 600 is exempt and 600 taxable.
                    mREsultadoSub(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= JE Then
                        mREsultadoSub(1) = mREsultadoSub(0)
                    ElseIf Not mREsultadoSub(0) / 2 > Exento Then
                        mREsultadoSub(1) = mREsultadoSub(0) / 2
                        mREsultadoSub(2) = mREsultadoSub(0) / 2
                    Else
                        mREsultadoSub(1) = Exento
                        mREsultadoSub(2) = mREsultadoSub(0) - Exento
                    End If
                End If
                Return mREsultadoSub
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Holiday pay is SueldoDiario * 2 per day, split like SUB_DESCANSO_. The exempt multiplier is
    ''' the day count rounded up, whatever nExentos the caller passes.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal Dias As Double, ByVal MontoAnterior As Double, _
                                 ByVal nExentos As Double) As Double()
        '------ Calculo de Tiempo Extra Festivo
        Dim mREsultadoSub(3) As Double
        Dim JE As Double
        Dim Exento As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    JE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds Dias up to a whole number: 2.5 gives 3 and 2 stays 2. IIf evaluates
                    ' both branches before choosing, which is harmless here.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    Exento = JE * 5 * nExentos
                    ' Example: 2.5 days at 400 give 2000. JE 100 makes the cap 100 * 5 * 3 = 1500;
                    ' half is 1000, so 1000 is exempt and 1000 taxable.
                    mREsultadoSub(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= JE Then
                        mREsultadoSub(1) = mREsultadoSub(0)
                    ElseIf Not mREsultadoSub(0) / 2 > Exento Then
                        mREsultadoSub(1) = mREsultadoSub(0) / 2
                        mREsultadoSub(2) = mREsultadoSub(0) / 2
                    Else
                        mREsultadoSub(1) = Exento
                        mREsultadoSub(2) = mREsultadoSub(0) - Exento
                    End If
                End If
                Return mREsultadoSub
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Bonus, concept 13. The first nonzero of Cap1, Cap2 and Cap3 becomes the amount; if all three
    ''' are zero, the loaded Total stays. The amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If .Item("13").Cap1 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retroactive pay has two captured parts: Cap1 is the taxable amount and Cap2 the exempt
    ''' amount. Example: Cap1 1000 and Cap2 200 give Total 1200, Gravado 1000 and Exento 200; 1000
    ''' goes to PGR1 and 200 to EXEN. p_42_FONDO_AHORRO_ later uses this Total as one of its bases.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim pretro As Double
                Dim pexento As Double

                If .Item("14").Cap1 Then
                    pretro = .Item("14").Cap1
                End If
                If .Item("14").Cap2 Then
                    pexento = .Item("14").Cap2
                End If
                .Item("14").Total = pretro + pexento
                .Item("PGR1").Total += pretro
                .Item("EXEN").Total += pexento
                .Item("14").Exento = pexento
                .Item("14").Gravado = pretro
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double shifts: Cap1 shifts, each paid at twice SueldoDiario, so 2 shifts at 400 give 1600.
    ''' Both branches read Cap1, so an uncaptured concept is paid on whatever Cap1 it arrived with,
    ''' and a capture with Cap1 zero pays 0.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule as p_13_GRATIFICACIONES_, applied to concept 16 and added to
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("16").Cap1 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 Then
                    .Item("16").Total = .Item("16").Cap3
                End If
                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture with a nonzero Cap1 sets the amount, and a capture with Cap1 zero clears it.
    ''' Without a capture the loaded Total is kept. Whatever results is added to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_16B_PRESTAMO_EMPLEADO_MES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("16B").Capturado Then
                            If .Item("16B").Cap1 Then
                                .Item("16B").Total = .Item("16B").Cap1
                            Else
                                .Item("16B").Total = 0
                            End If
                        End If

                        .Item("PGR1").Total += .Item("16B").Total
                        .Item("16B").Exento = 0
                        .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PRESTAMO_EMPLEADO_MES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sunday premium: Cap1 Sundays times SueldoDiario times gPARAMS02.PrimaDominical, exempt up to
    ''' JE per Sunday. Example: 2 Sundays at 400 with a rate of 0.25 give 200; with JE 100 the limit
    ''' is 200, so all of it is exempt. 3 Sundays at 600 give 450 against a limit of 300, leaving
    ''' 150 taxable.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Runs when Cap1 is nonzero or the concept is captured. Otherwise EX19
                        ' keeps its loaded Total, and that value is still added to EXEN below.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Capturado Then
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim JE As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            If .Item("19").Total > JE * .Item("19").Cap1 Then
                                .Item("EX19").Total = JE * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - JE * .Item("19").Cap1)
                                .Item("19").Exento = JE * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else

                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                        .Item("EXEN").Total += .Item("EX19").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation pay. Captured Cap1 days are paid at SueldoDiario and copied into the Cap1 of DVAC.
    ''' Without a capture, it is SueldoDiario times the DVAC total from c_DVAC_DIAS_VACACIONES_. The
    ''' amount is fully taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 Then
                            .Item("20").Total = .Item("20").Cap1 * (mTRABAJADOR.SueldoDiario)
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = 0
                        End If
                    Else
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    End If

                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium. Looks up vacation days and premium percent for the worker type and
    ''' completed years. It computes the premium from captures, or on the hire anniversary when
    ''' there is no capture. It then splits the premium into exempt and taxable parts against JE,
    ''' which here is 15 times the GetSalarioMinimo_ value, less what has already been exempted this
    ''' year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim JE As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' Completed years: whole days between hire and period end, integer-divided by 365,
                ' so 800 days give 2. c_AGUI_PROVISION_AGUINALDO_ counts seniority differently.
                Dim antiguedad As Integer = CInt(DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, _
                                        mPERIODO.FechaFinal, _
                                        FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) \ 365)

                ' The filter quotes the trimmed worker type and compares antiguedad as a number.
                ' When no row matches, DiasVac and Porcentaje stay 0, and every amount derived
                ' from them is 0.
                Dim cFactor As String = "CLAVE_FACTOR='" & mTRABAJADOR.TipoTrabajador.Trim & "' and antiguedad=" & antiguedad.ToString & ""

                Dim mDataRow() As DataRow = dbTIPOSINTEGRACION.Select(cFactor)
                Dim DiasVac As Double
                Dim Porcentaje As Double
                If mDataRow.Length > 0 Then
                    ' A DBNull column reads as 0.
                    DiasVac = IIf(Not IsDBNull(mDataRow(0)("dias_vacaciones")), mDataRow(0)("dias_vacaciones"), 0)
                    Porcentaje = IIf(Not IsDBNull(mDataRow(0)("porcentaje_prima")), mDataRow(0)("porcentaje_prima"), 0)
                End If

                If .Item("21").Capturado Then
                    ' Cap1 is a day count paid at the table premium rate, Cap2 a fixed amount, and
                    ' Cap3 a percent applied to DiasVac alone. Example: Cap1 6 at 400 with 25
                    ' percent gives 600.
                    If .Item("21").Cap1 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (Porcentaje / 100)
                    ElseIf .Item("21").Cap2 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 Then
                        .Item("21").Total = DiasVac * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Without a capture, the premium is paid only when the hire month equals the
                    ' period's start month in a later year and the hire day lies between the
                    ' period's start and end days. For example, a worker hired on day 10 with a
                    ' period of days 1 to 15 gets DiasVac * SueldoDiario * rate minus the premium
                    ' accumulated this year in mANUALES. Outside that window the loaded Total
                    ' stays.
                    If mTRABAJADOR.FechaIngreso.Year < mPERIODO.FechaInicial.Year _
                        And mTRABAJADOR.FechaIngreso.Month = mPERIODO.FechaInicial.Month Then
                        If mTRABAJADOR.FechaIngreso.Day >= mPERIODO.FechaInicial.Day _
                            And mTRABAJADOR.FechaIngreso.Day <= mPERIODO.FechaFinal.Day Then
                            .Item("21").Total = DiasVac * mTRABAJADOR.SueldoDiario * (Porcentaje / 100) - mANUALES.Item("21").AcumuladoAnual
                        End If
                    End If

                End If
                ' With annual data, the exempt room is JE minus the year's accumulated EX21,
                ' floored at 0. Example: JE 1500 and 1000 already exempt leave 500, so a premium
                ' of 800 gives 500 exempt and 300 taxable.
                If (Not (mANUALES Is Nothing)) Then
                    Dim punto As Double = JE - mANUALES.Item("EX21").AcumuladoAnual
                    If punto < 0 Then punto = 0.0
                    If punto > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = punto
                        .Item("PGR1").Total += .Item("21").Total - punto
                        .Item("21").Exento = punto
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    End If
                Else
                    ' Without annual data the cap is JE for this period alone. A zero or negative
                    ' total takes the else branch and is recorded as fully exempt.
                    If ((.Item("21").Total) > JE And .Item("21").Total > 0) Then
                        .Item("EX21").Total = JE
                        .Item("PGR1").Total += .Item("21").Total - JE
                        .Item("21").Exento = JE
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Productivity bonus: a nonzero Cap1 or else 0. Unlike most earnings here, it is added to
    ''' PGR2, the sum that c_PGR1_PERCEPCION_GRAVADA_ builds for Reglamento 86.
    ''' </summary>
    Public Function p_22_BONOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    .Item("22").Total = 0
                End If
                .Item("PGR2").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_BONOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule as p_13_GRATIFICACIONES_, applied to concept 29 and added to
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Year-end bonus: Cap1 days times SueldoDiario, exempt up to 30 times the GetSalarioMinimo_
    ''' value, with the excess added to PGR2. Example: 15 days at 400 give 6000; with a value of 100
    ''' the cap is 3000, so 3000 is exempt and 3000 taxable. Overridable for derived formularies.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                Dim JE As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                If .Item("30").Total > JE Then
                    .Item("EX30").Total = JE
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = JE
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    ' Here EX30 equals Total, so the PGR2 addition is 0.
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule as p_13_GRATIFICACIONES_, but the amount is added to PGR2
    ''' instead of PGR1.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31").Cap1 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 Then
                    .Item("31").Total = .Item("31").Cap3
                End If
                .Item("PGR2").Total += .Item("31").Total
                .Item("31").Exento = 0
                .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured overtime hours in Cap1: the first 18 are paid double and the rest triple, all
    ''' taxable. Example: 20 hours at 400 give 400 / 8 * 2 * 18 = 1800 plus 400 / 8 * 3 * 2 = 300,
    ''' so 2100. Without a capture, nothing is recalculated and nothing is added.
    ''' </summary>
    Public Function p_39_TIEMPO_EXTRA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("39").Capturado Then
                    If .Item("39").Cap1 <= 18 Then
                        .Item("39").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("39").Cap1
                    Else
                        .Item("39").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * 18
                        .Item("39").Total += mTRABAJADOR.SueldoDiario / 8 * 3 * (.Item("39").Cap1 - 18)
                    End If

                    .Item("39").Exento = 0
                    .Item("39").Gravado = .Item("39").Total - .Item("39").Exento
                    .Item("PGR1").Total += .Item("39").Gravado
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_39_TIEMPO_EXTRA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality premium. Takes Cap1 when it is nonzero or the concept is captured, else Cap2,
    ''' else Cap3. Failing all of those, it pays gPARAMS02.PremioAsistenciaSc to type SA workers.
    ''' Each paying branch adds the amount to PGR1 and PERC and marks it fully taxable.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("40").Cap1 Or .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                ElseIf .Item("40").Cap2 Then
                    .Item("40").Total = .Item("40").Cap2
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                ElseIf .Item("40").Cap3 Then
                    .Item("40").Total = .Item("40").Cap3
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                Else

                    ' Example: 1 absence offset by 1 vacation-rest day gives 0, which qualifies; 2
                    ' absences with no offset give 2, which does not, and the loaded Total stays.
                    If mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasDescansoVacaciones < 1 Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                            Dim Jornada As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            .Item("40").Total = gPARAMS02.PremioAsistenciaSc
                            .Item("PGR1").Total += .Item("40").Total
                            .Item("PERC").Total += .Item("40").Total
                            .Item("40").Exento = 0
                            .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

                        End If

                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rules as p_40_PREMIO_PUNTUALIDAD_ applied to concept 41, including the automatic
    ''' gPARAMS02.PremioAsistenciaSc amount for qualifying SA workers.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("41").Cap1 Or .Item("41").Capturado Then
                    .Item("41").Total = .Item("41").Cap1
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf .Item("41").Cap2 Then
                    .Item("41").Total = .Item("41").Cap2
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf .Item("41").Cap3 Then
                    .Item("41").Total = .Item("41").Cap3
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                Else
                    If mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasDescansoVacaciones < 1 Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                            Dim Jornada As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            .Item("41").Total = gPARAMS02.PremioAsistenciaSc
                            .Item("PGR1").Total += .Item("41").Total
                            .Item("PERC").Total += .Item("41").Total
                            .Item("41").Exento = 0
                            .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund contribution. A rate chosen by worker type is applied to the wage for days
    ''' worked, to pending-day pay (05) and to retroactive pay (14); the wage and pending-day parts
    ''' are held to a per-period cap. The whole result is exempt, and d_54_FONDO_AHORRO_ deducts it
    ''' again.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim JE As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Cap: JE * 30.4166 * 10 * 0.13, then halved. Example: JE 100 gives
                        ' 3954.158, halved to 1977.079.
                        Dim Exento As Double = JE * 30.4166 * 10 * 0.13

                        Exento /= 2

                        Dim DiasTotales As Integer = mPERIODO.Dias
                        ' Assigning the Double sum of DVIG and DVAC to an Integer rounds it, with
                        ' halves going to the even number: 14.5 becomes 14.
                        Dim DiasTrabajados As Integer = .Item("DVIG").Total + .Item("DVAC").Total


                        Dim Porcentaje As Double
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                            Porcentaje = gPARAMS02.FondoAhorroSp
                        Else
                            Porcentaje = gPARAMS02.FondoAhorroCp
                        End If

                        Dim Base1 As Double
                        Dim Base2 As Double
                        Dim Base3 As Double

                        ' If the full-period amount fits under the cap, the rate is paid on the
                        ' days actually worked; otherwise the cap is prorated by worked days.
                        ' Example: 400 * 15 * 0.13 = 780 fits under 1977.079, so 12 worked days
                        ' give 400 * 0.13 * 12 = 624. At SueldoDiario 1200 the full-period amount
                        ' is 2340, so Base1 = 1977.079 / 15 * 12 = 1581.66.
                        Base1 = mTRABAJADOR.SueldoDiario * DiasTotales * Porcentaje
                        If Base1 <= Exento Then
                            Base1 = mTRABAJADOR.SueldoDiario * Porcentaje * DiasTrabajados
                        Else
                            Base1 = Exento / DiasTotales * DiasTrabajados
                        End If

                        ' Pending-day pay adds the rate times the 05 Total. Above the cap, this
                        ' part is prorated by the pending day count, 05 Total / SueldoDiario. A
                        ' zero Total adds nothing.
                        If .Item("05").Total >= 0 Then
                            Base2 = .Item("05").Total * Porcentaje
                            If Base2 > Exento Then
                                Base2 = Exento / DiasTotales * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                            End If
                        End If


                        ' Retroactive pay adds its rate share without any cap. The 14 Total
                        ' includes both its taxable and exempt parts.
                        If Not .Item("14").Total = 0 Then
                            Base3 = .Item("14").Total * Porcentaje
                        End If

                        Base1 += Base2
                        Base1 += Base3
                        ' Total, EX42 and Exento all get the same sum, so Gravado comes out 0.
                        .Item("42").Total = Base1
                        .Item("EX42").Total = Base1
                        .Item("EXEN").Total += .Item("EX42").Total
                        .Item("42").Exento = Base1
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Food vouchers: rate times wage for the days worked, capped and rounded to whole units. The
    ''' result is split into exempt and taxable parts recorded on concept 45.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                Dim Base1 As Double
                With mTRABAJADOR
                    With mCONCEPTOS

                        '-------------------------------------------------------

                        Dim DiasTrabajados As Integer = .Item("DVIG").Total + .Item("DVAC").Total
                        ' DiasTotales is the period's own day count and is used only to prorate
                        ' the pending-day part.
                        Dim DiasTotales As Integer = mPERIODO.Dias
                        Dim SMi As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The exempt cap SMi * 15.2 is rounded to a whole unit with Math.Round's
                        ' default to-even rule: 1520.5 becomes 1520.
                        Dim Exento As Double = SMi * 15.2
                        Exento = Round(Exento, 0)
                        Dim Porcentaje As Double
                        ' A captured Cap1 is a fixed amount. Porcentaje then stays 0, so the
                        ' pending-day part below adds nothing.
                        If .Item("45").Capturado Then
                            If .Item("45").Cap1 Then
                                Base1 = .Item("45").Cap1
                            Else
                                Base1 = 0
                            End If
                        Else
                            ' Without a capture: SueldoDiario times worked days times the type
                            ' rate, ValesDespensaSp for SA workers and ValesDespensaCp for all
                            ' others.
                            If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                                Porcentaje = gPARAMS02.ValesDespensaSp
                                Base1 = mTRABAJADOR.SueldoDiario * DiasTrabajados * Porcentaje
                            Else

                                Porcentaje = gPARAMS02.ValesDespensaCp
                                Base1 = mTRABAJADOR.SueldoDiario * DiasTrabajados * Porcentaje
                            End If
                        End If

                        If Base1 > Exento Then
                            Base1 = Exento
                        End If

                        Dim Base2 As Double
                        ' Pending-day pay adds the rate times the 05 Total, prorated by pending
                        ' days when it is over the cap. This part is added after Base1 has been
                        ' capped.
                        If .Item("05").Total >= 0 Then
                            Base2 = .Item("05").Total * Porcentaje
                            If Base2 > Exento Then
                                Base2 = Exento / DiasTotales * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                            End If
                        End If

                        Base1 += Base2
                        ' Rounds to a whole unit. Fractions above .5 go up and exactly .5 goes
                        ' down: 123.6 becomes 124 and 123.5 becomes 123.
                        If (Base1 - Decimal.Truncate(Base1)) > 0.5 Then
                            Base1 = Decimal.Truncate(Base1) + 1
                        Else
                            Base1 = Decimal.Truncate(Base1)
                        End If
                        .Item("45").Total = Base1

                        ' The exempt portion is limited again, now to SMi times worked days: SMi
                        ' 100 over 15 days allows 1500, so a total of 1520 splits into 1500 exempt
                        ' and 20 taxable.
                        Exento = SMi * DiasTrabajados

                        Dim Exento2 As Double = IIf(.Item("45").Total <= Exento, .Item("45").Total, Exento)
                        ' The exempt part is recorded on EX49 and added to EXEN, and the rest of
                        ' 45 is added to PGR1.
                        .Item("EX49").Total = Exento2

                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total

                        .Item("45").Exento = Exento2
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            ' The error message includes the worker's key, to show which worker failed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund return. A captured Cap1, or 0, sets concept 71 in this period's collection.
    ''' Without a capture the result goes to concept 71 of mANUALES instead: twice the year's
    ''' accumulated 42 minus what 71 has already returned. Example: 5000 accumulated and nothing
    ''' returned give 10000.
    ''' </summary>
    Public Function p_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("71").Capturado Then
                    If .Item("71").Cap1 Then
                        .Item("71").Total = .Item("71").Cap1
                    Else
                        .Item("71").Total = 0
                    End If
                Else
                    mANUALES.Item("71").Total = mANUALES.Item("42").AcumuladoAnual * 2 - mANUALES.Item("71").AcumuladoAnual
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    '------------ Funciones para deducciones.
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Tax by a named table. Passes the taxable total PGR1, held in mDIAS, and the trimmed
        ' Tabla_Ispt to CLS_IMPUESTOS for tax and subsidy, and stores them in IMP1 and CRED. The
        ' net becomes deduction 51 when positive, or a negative 51A when the subsidy is larger.
        ' Example: tax 500 and subsidy 200 give 51 = 300; tax 100 and subsidy 250 give 51A = -150.
        ' Overridable.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Double
                    Dim mIMPUESTO As Double
                    Dim mSUBSIDIO1 As Double
                    Dim mSUBSIDIO2 As Double
                    mDIAS = .Item("PGR1").Total
                    mIMPUESTO = 0
                    mSUBSIDIO1 = 0
                    ' With PGR1 zero or negative, both tax and subsidy stay 0.
                    If mDIAS > 0 Then
                        mIMPUESTO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mDIAS)
                        mSUBSIDIO1 = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mDIAS)
                    End If
                    .Item("IMP1").Total = mIMPUESTO
                    .Item("CRED").Total = mSUBSIDIO1
                    mSUBSIDIO2 = .Item("IMP1").Total - .Item("CRED").Total
                    ' A net of exactly 0 leaves 51 and 51A holding whatever they already had.
                    If mSUBSIDIO2 > 0 Then
                        .Item("51").Total = mSUBSIDIO2
                        .Item("51A").Total = 0
                    ElseIf mSUBSIDIO2 < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mSUBSIDIO2
                    End If

                    ' A captured 51 replaces the table result with the first nonzero of Cap1, Cap2
                    ' and Cap3 and clears 51A. A captured 51A is handled afterwards, so when both
                    ' are captured, 51 ends at 0.
                    If .Item("51").Capturado Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 Then
                            .Item("51").Total = .Item("51").Cap2

                        ElseIf .Item("51").Cap3 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If

                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tax by the built-in tables. Projects the period's taxable income to a monthly base, applies
    ''' the tax, subsidy and credit tables to it, and scales each result back to the days paid.
    ''' Outside the month's first period, the base and results include the earlier periods' figures
    ''' held on the worker in the _anterior fields, and what those periods already recorded is
    ''' subtracted, so the month is taxed as a whole.
    ''' </summary>
    Public Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim DiasTotales As Double
                    Dim DiasTotalesant As Double
                    Dim Tablas1 As CLS_TABLAS_IMPUESTOS
                    Dim Tablas2 As CLS_TABLAS_IMPUESTOS
                    Dim Tablas3 As CLS_TABLAS_IMPUESTOS
                    Dim Limite As Double
                    Dim Cuota As Double
                    Dim PorcExcedente As Double
                    Dim Excedente As Double
                    Dim LimiteS As Double
                    Dim CuotaS As Double
                    Dim PorcExcedenteS As Double
                    Dim SubsidioBruto As Double
                    Dim SubsidioSubsidiados As Double
                    Dim BaseISP As Double

                    ' Days paid are DVIG + DVAC + DPEND, and the _anterior fields supply the same
                    ' count for earlier periods of the month.
                    DiasTotales = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                    DiasTotalesant = mTRABAJADOR.DVIG_anterior + mTRABAJADOR.DIAS_anterior + mTRABAJADOR.DPEND_anterior
                    If mPERIODO.IsMesInicio Then

                        If DiasTotales > 0 Then
                            ' Example: PGR1 6000 over 15 days gives 6000 / 15 * 30.4166 =
                            ' 12166.64. Zero days give a base of 0.
                            BaseISP = (.Item("PGR1").Total / DiasTotales) * 30.4166
                        Else
                            BaseISP = 0
                        End If
                    Else
                        ' Example: 6000 now plus 6000 before, over 15 + 15 days, gives 12000 / 30
                        ' * 30.4166 = 12166.64, the same monthly base.
                        BaseISP = .Item("PGR1").Total + mTRABAJADOR.PGR1_anterior

                        If (DiasTotales + DiasTotalesant <> 0) Then
                            BaseISP = BaseISP / (DiasTotales + DiasTotalesant)
                            BaseISP = BaseISP * 30.4166
                        Else
                            BaseISP = 0
                        End If


                    End If

                    ' A captured PGR1, taken as the first nonzero Cap, replaces both the income
                    ' and the base. The base is then built from this period's days only, without
                    ' the earlier periods.
                    If .Item("PGR1").Cap1 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        BaseISP = (.Item("PGR1").Total / DiasTotales) * 30.4166
                    ElseIf .Item("PGR1").Cap2 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        BaseISP = (.Item("PGR1").Total / DiasTotales) * 30.4166
                    ElseIf .Item("PGR1").Cap3 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        BaseISP = (.Item("PGR1").Total / DiasTotales) * 30.4166
                    End If


                    '------------------------------------------------------------
                    '---- Tablas de ISPT, Subsidios y Credito al Salario
                    '------------------------------------------------------------
                    Tablas1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseISP)
                    ' Each GetTablaImpuestos call picks the table row that matches BaseISP; the
                    ' three rows feed the tax, subsidy and credit steps in turn.
                    Tablas2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseISP)
                    Tablas3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseISP)
                    '-----------------------------
                    '--- Impuesto.
                    '-----------------------------
                    Limite = Tablas1.LimiteInferior
                    Cuota = Tablas1.CuotaFija
                    PorcExcedente = Tablas1.Excedente / 100
                    ' Monthly tax is CuotaFija plus the excess over LimiteInferior times the row's
                    ' percent. Example: base 12166.64, limit 10000, 20 percent and fixed 1000 give
                    ' 2166.64 * 0.20 = 433.33, plus 1000, which is 1433.33.
                    Excedente = (BaseISP - Limite) * PorcExcedente + Cuota

                    If mPERIODO.IsMesInicio Then
                        ' Scaled to the period: 1433.33 / 30.4166 * 15 = 706.85.
                        .Item("IMP1").Total = (Excedente / 30.4166) * DiasTotales
                    Else
                        ' Later periods compute the tax for all days of the month so far and
                        ' subtract IMP1_anterior, leaving only this period's share.
                        .Item("IMP1").Total = (Excedente / 30.4166) * (DiasTotales + DiasTotalesant) - mTRABAJADOR.IMP1_anterior
                    End If

                    '-----------------------------
                    '--- Subsidio.
                    '-----------------------------
                    LimiteS = Tablas2.LimiteInferior
                    CuotaS = Tablas2.CuotaFija
                    PorcExcedenteS = Tablas2.Excedente / 100
                    ' Subsidy applies the subsidy row's percent on top of the tax row's percent to
                    ' the excess over the subsidy limit, adds CuotaS, and scales the result by
                    ' gPARAMS02.FactorSubcidio. SUBN gets the remainder that the factor leaves
                    ' out.
                    SubsidioBruto = ((BaseISP - LimiteS) * PorcExcedente * PorcExcedenteS + CuotaS) * gPARAMS02.FactorSubcidio
                    If mPERIODO.IsMesInicio Then
                        .Item("SUBS").Total = (SubsidioBruto / 30.4166) * DiasTotales
                        .Item("SUBN").Total = (((BaseISP - LimiteS) * PorcExcedente * PorcExcedenteS + CuotaS) - SubsidioBruto) / 30.4166 * DiasTotales
                    Else
                        .Item("SUBS").Total = (SubsidioBruto / 30.4166) * (DiasTotales + DiasTotalesant) - mTRABAJADOR.SUBS_anterior
                        .Item("SUBN").Total = (((BaseISP - LimiteS) * PorcExcedente * PorcExcedenteS + CuotaS) - SubsidioBruto) / 30.4166 * (DiasTotales + DiasTotalesant)
                    End If

                    '-----------------------------
                    '--- Credito al Salario.
                    '-----------------------------
                    CuotaS = Tablas3.CuotaFija
                    If mPERIODO.IsMesInicio Then
                        ' Credit is the credit row's CuotaFija prorated to the days paid; later
                        ' periods subtract CRED_anterior.
                        .Item("CRED").Total = (CuotaS / 30.4166) * DiasTotales
                    Else
                        .Item("CRED").Total = (CuotaS / 30.4166) * (DiasTotales + DiasTotalesant) - mTRABAJADOR.CRED_anterior
                    End If

                    ' Net = IMP1 - (SUBS + CRED). It is rounded to whole units below, then booked
                    ' on 51 when positive and as a negative 51A otherwise.
                    SubsidioSubsidiados = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                    If SubsidioSubsidiados > 0 Then
                        ' A fraction above .5 rounds up and any other fraction is dropped: 300.6
                        ' becomes 301 and 300.5 becomes 300.
                        SubsidioSubsidiados = IIf(Abs(SubsidioSubsidiados - Decimal.Truncate(SubsidioSubsidiados)) > 0.5, Decimal.Truncate(SubsidioSubsidiados) + 1, Decimal.Truncate(SubsidioSubsidiados))
                        .Item("51").Total = SubsidioSubsidiados
                        .Item("51A").Total = 0
                    Else
                        ' Mirror rule for negatives: -150.7 becomes -151 and -150.3 becomes -150.
                        ' A net of exactly 0 sets both 51 and 51A to 0.
                        SubsidioSubsidiados = IIf(Abs(SubsidioSubsidiados - Decimal.Truncate(SubsidioSubsidiados)) > 0.5, Decimal.Truncate(SubsidioSubsidiados) - 1, Decimal.Truncate(SubsidioSubsidiados))
                        .Item("51").Total = 0
                        .Item("51A").Total = SubsidioSubsidiados

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extra tax on the taxable parts of the year-end bonus (30 minus EX30) and the vacation
    ''' premium (21 minus EX21). Each amount is spread over a month as amount / 365 * 30.4. The
    ''' monthly salary's tax is computed with and without that slice, and the marginal rate found is
    ''' applied to the whole amount. The sum is added on top of 51, so this step must follow the
    ''' main tax step.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim iDias As Integer
                Dim SueldoMensual As Double

                Dim spdmes As Double   'sueldo por dia por mensual
                Dim impMesActual As Double
                Dim spd_sb As Double
                Dim imppp As Double
                Dim PP As Double
                Dim imppp_isr As Double
                Dim impAG As Double
                Dim AG As Double
                Dim ag_isr As Double


                Dim oCLS_IMPUESTOanterior As New CLS_IMPUESTOS
                Dim oCLS_IMPUESTOactual As New CLS_IMPUESTOS
                Dim oCLS_IMPUESTOMAsAG As New CLS_IMPUESTOS


                ' Monthly salary is SueldoDiario times the days in the month of FechaInicial: 400
                ' * 31 = 12400.
                iDias = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                SueldoMensual = mTRABAJADOR.SueldoDiario * iDias

                oCLS_IMPUESTOanterior.CalculoReglamento113_(SueldoMensual)

                PP = .Item("30").Total - .Item("EX30").Total

                ' Example: PP 3650 gives 3650 / 365 * 30.4 = 304.
                spdmes = PP / 365 * 30.4

                spd_sb = SueldoMensual + spdmes
                oCLS_IMPUESTOactual.CalculoReglamento113_(spd_sb)

                impMesActual = oCLS_IMPUESTOactual.ISPT - oCLS_IMPUESTOanterior.ISPT

                If Not spdmes = 0 Then
                    ' If the tax rises by 60.8 when 304 is added, the rate is 0.2 and the bonus
                    ' tax is 3650 * 0.2 = 730. A zero slice adds nothing and avoids dividing by
                    ' zero.
                    imppp_isr = impMesActual / spdmes
                    imppp = PP * imppp_isr
                Else
                    imppp = 0
                End If


                AG = .Item("21").Total - .Item("EX21").Total

                spdmes = AG / 365 * 30.4

                spd_sb = SueldoMensual + spdmes

                ' oCLS_IMPUESTOanterior still holds the tax on salary alone, so this difference is
                ' the marginal tax of the premium slice only.
                oCLS_IMPUESTOMAsAG.CalculoReglamento113_(spd_sb)
                impMesActual = oCLS_IMPUESTOMAsAG.ISPT - oCLS_IMPUESTOanterior.ISPT


                If Not spdmes = 0 Then
                    ag_isr = impMesActual / spdmes
                    impAG = AG * ag_isr
                Else
                    impAG = 0
                End If

                ' Both extra amounts are added to 51 as it stands, on top of the d_51_ISPT_
                ' result.
                .Item("51").Total += (imppp + impAG)

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_SYMENIX.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds tax on PGR3 at the monthly salary's average rate: the ISPT on SueldoDiario times the
    ''' days in the month, divided by that salary. Example: a salary of 12000 with ISPT 1200 gives
    ''' 10 percent, so a PGR3 of 2000 adds 200 to 51.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim iDias As Integer
                Dim SueldoMensual As Double
                Dim impMesActual As Double
                Dim PGR3 As Double
                Dim iSpr As Double
                Dim oCLS_IMPUESTOactual As New CLS_IMPUESTOS

                iDias = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                SueldoMensual = mTRABAJADOR.SueldoDiario * iDias
                oCLS_IMPUESTOactual.CalculoReglamento113_(SueldoMensual)
                iSpr = oCLS_IMPUESTOactual.ISPT / SueldoMensual

                PGR3 = .Item("PGR3").Total
                impMesActual = PGR3 * iSpr

                .Item("51").Total += impMesActual


            End With
        Catch ex As Exception
            MessageBox.Show("CLS_SYMENIX.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a capture acts here: a nonzero Cap1 becomes the annual adjustment and a zero Cap1
    ''' clears it. A collection without 51D is skipped.
    ''' </summary>
    Public Function d_51D_AJUSTE_ISR_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If Not .Item("51D") Is Nothing Then
                    If .Item("51D").Capturado() Then
                        If .Item("51D").Cap1 Then
                            .Item("51D").Total = .Item("51D").Cap1
                        Else
                            .Item("51D").Total = 0
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AJUSTE_ISR_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Worker social-security deduction. A captured amount takes priority, and a SueldoIntegrado
    ''' below JN * 1.0452 pays nothing. Otherwise several contributions are computed from the newest
    ''' dbPORCIMSS rate row, their sum is stored in 52, and 52A is cleared.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                Dim JN As Double
                Dim Pcv_Pat As Double
                Dim Crp_Pat As Double
                Dim Rt As Double
                Dim Iv_Pat As Double
                Dim Pp_Pat As Double
                Dim Cv_Obrero As Double
                Dim Iv_Obrero As Double
                Dim Cv_Pat As Double
                Dim Dias As Integer
                Dim DiasAusentismo As Integer
                Dim DiasIncapacidad As Integer
                Dim IGuardes As Double
                Dim Guardes As Double
                Dim imms As Double
                Dim mRows() As DataRow
                Dim dSubsidio As DataRow
                Dim jimss As Double
                Dim IvStandar As Integer
                Dim CvStandar As Integer

                JN = gPARAMS02.SalarioMinimoDf
                If .Item("52").Cap1 Then
                    .Item("52").Total = .Item("52").Cap1
                ElseIf .Item("52").Cap2 Then
                    .Item("52").Total = .Item("52").Cap2
                ElseIf .Item("52").Cap3 Then
                    .Item("52").Total = .Item("52").Cap3
                ElseIf mTRABAJADOR.SueldoIntegrado < JN * 1.0452 Then
                    .Item("52").Total = 0
                Else
                    imms = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                    IGuardes = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) _
                    / mTRABAJADOR.DiasTrabajados
                    jimss = mTRABAJADOR.SueldoIntegrado
                    ' Selects rows dated up to the current clock time, newest first, and uses only
                    ' the first. DBNull columns read as 0, and with no rows every rate stays 0.
                    mRows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If mRows.Length > 0 Then
                        dSubsidio = mRows(0)
                        Pcv_Pat = IIf(Not IsDBNull(dSubsidio("cpt")), dSubsidio("cpt"), 0)
                        Pp_Pat = IIf(Not IsDBNull(dSubsidio("pdt")), dSubsidio("pdt"), 0)
                        Crp_Pat = IIf(Not IsDBNull(dSubsidio("crpt")), dSubsidio("crpt"), 0)
                        Iv_Pat = IIf(Not IsDBNull(dSubsidio("ivt")), dSubsidio("ivt"), 0)
                        Rt = IIf(Not IsDBNull(dSubsidio("cvt")), dSubsidio("cvt"), 0)


                        CvStandar = IIf(Not IsDBNull(dSubsidio("cvst")), dSubsidio("cvst"), 0)
                        IvStandar = IIf(Not IsDBNull(dSubsidio("ivst")), dSubsidio("ivst"), 0)
                    End If

                    ' Day base is DVIG + DPEND + DVAC. The DAUS absences are added to it for the
                    ' first three items but not for the two capped items below.
                    Dias = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    DiasAusentismo = .Item("DAUS").Total
                    DiasIncapacidad = .Item("DINCAP").Total

                    ' Only the SueldoIntegrado above 3 * JN is charged at rate cpt, and a negative
                    ' result is clamped to 0. Example: JN 100, SueldoIntegrado 500, rate 1.1 and
                    ' 15 days give 200 * 0.011 * 15 = 33.
                    Guardes = (jimss - JN * 3) * (Pcv_Pat / 100) * (Dias + DiasAusentismo)
                    If Guardes < 0 Then Guardes = 0
                    Cv_Obrero = jimss * (Pp_Pat / 100) * (Dias + DiasAusentismo)
                    Crp_Pat = jimss * (Crp_Pat / 100) * (Dias + DiasAusentismo)

                    ' The base for this item is capped at IvStandar times JN: IvStandar 25 and JN
                    ' 100 cap it at 2500 per day.
                    If mTRABAJADOR.SueldoIntegrado >= IvStandar * JN Then
                        Iv_Obrero = JN * IvStandar * (Iv_Pat / 100) * Dias
                    Else
                        Iv_Obrero = mTRABAJADOR.SueldoIntegrado * (Iv_Pat / 100) * Dias
                    End If
                    ' Same capping, using CvStandar and rate cvt.
                    If mTRABAJADOR.SueldoIntegrado >= CvStandar * JN Then
                        Cv_Pat = JN * CvStandar * (Rt / 100) * Dias
                    Else
                        Cv_Pat = mTRABAJADOR.SueldoIntegrado * (Rt / 100) * Dias
                    End If
                    If Guardes < 0 Then Guardes = 0
                    .Item("52").Total = Guardes + Cv_Obrero + Crp_Pat + Iv_Obrero + Cv_Pat
                    .Item("52A").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Food-voucher deduction. A captured nonzero Cap1 sets both this deduction and the earning 45,
    ''' replacing the amount p_45_VALES_DESPENSA_ computed. Otherwise the deduction equals the Total
    ''' of 45.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' First nonzero of Cap1, Cap2 and Cap3; when all are zero, the loaded Total stays.
    ''' </summary>
    Public Function d_53A_CUOTA_SINDICAL_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If .Item("53A").Cap1 Then
                    .Item("53A").Total = .Item("53A").Cap1
                ElseIf .Item("53A").Cap2 Then
                    .Item("53A").Total = .Item("53A").Cap2
                ElseIf .Item("53A").Cap3 Then
                    .Item("53A").Total = .Item("53A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SINDICAL_EXTRAORDINARIA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund deduction. A captured Cap1 sets 54 and 54A. Otherwise both equal contribution
    ''' 42 from p_42_FONDO_AHORRO_, and each Saldo becomes the year's accumulated amount in mANUALES
    ''' plus this period, or this period alone when mANUALES lacks 54.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then

                    If .Item("54").Cap1 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If Not IsNothing(mANUALES.Item("54")) Then
                        .Item("54").Saldo = mANUALES.Item("54").AcumuladoAnual + .Item("54").Total
                        .Item("54A").Saldo = mANUALES.Item("54A").AcumuladoAnual + .Item("54A").Total
                    Else
                        .Item("54").Saldo = .Item("54").Total
                        .Item("54A").Saldo = .Item("54A").Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Alimony. A capture takes Cap1. Otherwise the worker's kardex is loaded, and
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia receives PERC, 51, 51A and 52, so this step must
    ''' follow the ones that set them.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else

                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, CStr(mPERIODO.TipoNomina), mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing-loan deduction by TipoCredito. Types 1 and 4 take ValorCredito percent of
    ''' SueldoIntegrado times DVIG + DPEND + DVAC. Type 2 takes ValorCredito divided by 30 / 15 = 2.
    ''' Type 3 takes gPARAMS02.SalarioMinimoDf times ValorCredito, also divided by 2. Other types
    ''' leave the loaded Total.
    ''' </summary>
    Public Function d_56_PRESTAMOS_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim DiasTotales As Integer
                    DiasTotales = mPERIODO.Dias
                    DiasTotales = 15
                    If .Item("56").Capturado Then
                        If .Item("56").Cap1 Then
                            .Item("56").Total = .Item("56").Cap1
                        Else
                            .Item("56").Total = 0
                        End If
                    Else
                        Dim birnrf As Double
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Example: SueldoIntegrado 500 over 15 days is 7500; with ValorCredito
                            ' 20 this gives 7500 * 20 / 100 = 1500.
                            birnrf = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total)
                            .Item("56").Total = mTRABAJADOR.ValorCredito * birnrf / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' DiasTotales is 15 at this point, so the divisor is 2 and
                            ' ValorCredito 1000 gives 500.
                            .Item("56").Total = mTRABAJADOR.ValorCredito / (30 / DiasTotales)

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
                            .Item("56").Total = SalarioMinimo * mTRABAJADOR.ValorCredito / (30 / DiasTotales)
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_PRESTAMOS_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture: Cap1 or 0. Without a capture, the concept and mSALDOS go to CalculaSaldoConcepto
    ''' with False as the third argument; the same pattern serves concepts 62, 65, 65A, 65C, 68, 75,
    ''' 76 and 77.
    ''' </summary>
    Public Function d_57_SAM_CLUB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("57").Capturado Then
                        If .Item("57").Cap1 Then
                            .Item("57").Total = .Item("57").Cap1
                        Else
                            .Item("57").Total = 0
                        End If
                    Else
                        CalculaSaldoConcepto(mCONCEPTOS.Item("57"), mSALDOS, False)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_SAM_CLUB : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union fee. A capture takes priority. Otherwise type SA workers flagged CuotaSindical pay
    ''' gPARAMS02.CuotaSindicalMonto, and everyone else keeps the loaded Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                        If mTRABAJADOR.CuotaSindical Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Meal deduction, active only when gPARAMS02.DescuentoComedor is set. Without a capture the
    ''' amount is (DVIG + DPEND) / 1.1666 times SalarioMinimoDf times gPARAMS02.Alimentos. The day
    ''' sum is rounded to an Integer first.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Dias As Integer
            Dim SalarioMinimo As Double
            With mCONCEPTOS
                If gPARAMS02.DescuentoComedor Then
                    SalarioMinimo = gPARAMS02.SalarioMinimoDf
                    If .Item("59").Capturado Then
                        If .Item("59").Cap1 Then
                            .Item("59").Total = .Item("59").Cap1
                        Else
                            .Item("59").Total = 0
                        End If
                    Else
                        Dias = .Item("DVIG").Total + .Item("DPEND").Total
                        ' Example: 14 days give 14 / 1.1666 = 12.0007; at 100 with a rate of 0.2
                        ' that is 240.01.
                        .Item("59").Total = Dias / 1.1666
                        .Item("59").Total = .Item("59").Total * SalarioMinimo * gPARAMS02.Alimentos
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' First nonzero of Cap1, Cap2 and Cap3; when all are zero, the loaded Total stays.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Cap1 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 Then
                        .Item("61").Total = .Item("61").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture: Cap1 or 0. Without a capture, the amount comes from CalculaSaldoConcepto over
    ''' mSALDOS, as in d_57_SAM_CLUB_.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("62").Capturado Then
                    If .Item("62").Cap1 Then
                        .Item("62").Total = .Item("62").Cap1
                    Else
                        .Item("62").Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS.Item("62"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a capture acts here; without one, the loaded Total stays.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    If .Item("63").Cap1 Then
                        .Item("63").Total = .Item("63").Cap1
                    Else
                        .Item("63").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union-loan deduction from balances. Every mSALDOS entry with ClaveConcepto 63A adds its
    ''' installment, or only its remaining balance when that is smaller. The concept's Saldo takes
    ''' what is left.
    ''' </summary>
    Public Function d_63A_PRESTAMO_CAJA_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("63A").Capturado Then
                    If .Item("63A").Cap1 Then
                        .Item("63A").Total = .Item("63A").Cap1
                    Else
                        .Item("63A").Total = 0
                    End If
                Else
                    If Not mSALDOS Is Nothing Then
                        Dim mSALDO As CLS_SALDOS
                        Dim SaldoTemporal As Double
                        For Each mSALDO In mSALDOS
                            If mSALDO.ClaveConcepto = "63A" Then
                                ' Example: balance 300 and installment 200 deduct 200 and leave
                                ' 100; balance 150 and installment 200 deduct 150 and leave 0.
                                ' With several entries, Total sums them all and Saldo keeps the
                                ' last entry's remainder. Total is added to, not reset first.
                                SaldoTemporal = mSALDO.Saldo - mSALDO.Descuento
                                .Item("63A").Total += IIf(SaldoTemporal > 0, mSALDO.Descuento, mSALDO.Saldo)
                                mCONCEPTOS.Item("63A").Saldo = IIf(SaldoTemporal > 0, SaldoTemporal, 0)
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63A_PRESTAMO_CAJA_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-box deduction. A capture takes Cap1 or 0. Without one, CalculaSaldoConcepto runs
    ''' with True as its third argument, and Saldo becomes the annual accumulated 64 plus this
    ''' period, or this period alone when mANUALES lacks 64.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("64").Capturado Then
                    If .Item("64").Cap1 Then
                        .Item("64").Total = .Item("64").Cap1
                    Else
                        .Item("64").Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS.Item("64"), mSALDOS, True)
                    If Not IsNothing(mANUALES.Item("64")) Then
                        .Item("64").Saldo = mANUALES.Item("64").AcumuladoAnual + .Item("64").Total
                    Else
                        .Item("64").Saldo = .Item("64").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a capture acts here; without one, the loaded Total stays.
    ''' </summary>
    Public Function d_64C_VENTAS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("64C").Capturado Then
                    If .Item("64C").Cap1 Then
                        .Item("64C").Total = .Item("64C").Cap1
                    Else
                        .Item("64C").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64C_VENTAS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture or balance, with the same pattern as d_57_SAM_CLUB_.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS.Item("65"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture or balance, with the same pattern as d_57_SAM_CLUB_.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS.Item("65A"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CxC_EMPLEADOS_d_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture or balance, with the same pattern as d_57_SAM_CLUB_.
    ''' </summary>
    Public Function d_65C_CITY_CLUB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    If .Item("65C").Cap1 Then
                        .Item("65C").Total = .Item("65C").Cap1
                    Else
                        .Item("65C").Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS.Item("65C"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CxC_EMPLEADOS_d_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the fixed gPARAMS02.PolizaSeguroInfonavit only when housing-loan deduction 56 is
    ''' positive and mPERIODO.IsBimestreInicio is true. It reads 56, so d_56_PRESTAMOS_INFONAVIT_
    ''' must run first.
    ''' </summary>
    Public Function d_66_POLIZA_SEGURO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                If mCONCEPTOS.Item("56").Total > 0 Then
                    If mPERIODO.IsBimestreInicio Then
                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_POLIZA_SEGURO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture or balance, with the same pattern as d_57_SAM_CLUB_.
    ''' </summary>
    Public Function d_68_VENTA_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    If .Item("68").Cap1 Then
                        .Item("68").Total = .Item("68").Cap1
                    Else
                        .Item("68").Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS.Item("68"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CxC_EMPLEADOS_d_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a capture acts here; without one, the loaded Total stays.
    ''' </summary>
    Public Function d_69_UNIFORMES_SOFT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    If .Item("69").Cap1 Then
                        .Item("69").Total = .Item("69").Cap1
                    Else
                        .Item("69").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("UNIFORMES_SOFT_d_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a capture acts here; without one, the loaded Total stays.
    ''' </summary>
    Public Function d_71A_PRESTAMO_EMPRESA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("71A").Capturado Then
                    If .Item("71A").Cap1 Then
                        .Item("71A").Total = .Item("71A").Cap1
                    Else
                        .Item("71A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("PRESTAMO_EMPRESA_d_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a capture acts here; without one, the loaded Total stays.
    ''' </summary>
    Public Function d_72_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    If .Item("72").Cap1 Then
                        .Item("72").Total = .Item("72").Cap1
                    Else
                        .Item("72").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture or balance, with the same pattern as d_57_SAM_CLUB_.
    ''' </summary>
    Public Function d_75_PROMO_BIEN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("75").Capturado Then
                    If .Item("75").Cap1 Then
                        .Item("75").Total = .Item("75").Cap1
                    Else
                        .Item("75").Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS.Item("75"), mSALDOS, False)
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("PROMO_BIEN_d_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture or balance, with the same pattern as d_57_SAM_CLUB_.
    ''' </summary>
    Public Function d_76_IMAGEN_DENTAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("76").Capturado Then
                    If .Item("76").Cap1 Then
                        .Item("76").Total = .Item("76").Cap1
                    Else
                        .Item("76").Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS.Item("76"), mSALDOS, False)
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("d_76_IMAGEN_DENTAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture or balance, with the same pattern as d_57_SAM_CLUB_.
    ''' </summary>
    Public Function d_77_IMP_ELIZONDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("77").Capturado Then
                    If .Item("77").Cap1 Then
                        .Item("77").Total = .Item("77").Cap1
                    Else
                        .Item("77").Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS.Item("77"), mSALDOS, False)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_IMP_ELIZONDO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Only a capture acts here; without one, the loaded Total stays.
    ''' </summary>
    Public Function d_80_VENTA_COLABORADORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    If .Item("80").Cap1 Then
                        .Item("80").Total = .Item("80").Cap1
                    Else
                        .Item("80").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_VENTA_COLABORADORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay to whole units and books the difference as REDO. Cash workers round TOTA and
    ''' everyone else CHEQ. REDO is added to DEDU, so PERC - DEDU equals the rounded amount.
    ''' Example: 1234.56 becomes 1235 with REDO -0.44. Math.Round's default sends 1234.5 to 1234.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim pagomenos As Double
                Dim Pagomas As Double
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    '--- Redondo el informativo de acuerdo a las entidades.
                    Pagomas = Round(.Item("TOTA").Total, 0)
                    pagomenos = .Item("TOTA").Total - Pagomas
                    pagomenos = Round(pagomenos, 2)
                    .Item("REDO").Total = pagomenos
                    .Item("TOTA").Total = Pagomas
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    Pagomas = Round(.Item("CHEQ").Total, 0)
                    pagomenos = .Item("CHEQ").Total - Pagomas
                    pagomenos = Round(pagomenos, 2)
                    .Item("REDO").Total = pagomenos
                    .Item("CHEQ").Total = Pagomas
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Drops the fractional part of net pay after adding the worker's AJUSTE_anterior, and carries
    ''' that fraction as AJUS. Example: TOTA 1234.56 with 0.30 carried gives 1234.86, so 1234 is
    ''' paid and an AJUS of 0.86 is added to DEDU.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim Temporal As Int32
                    Temporal = CInt(Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = (.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - Temporal
                    .Item("TOTA").Total = Temporal
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    Dim Temporal As Int32
                    Temporal = CInt(Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = (.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - Temporal
                    .Item("CHEQ").Total = Temporal
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    '--- Busecas
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Adds to 49 the Total of every concept whose trimmed key occurs anywhere in the text
        ' gPARAMS02.ConceptosPrevisionSocial, using the position InStr returns as the test. 49 is
        ' not cleared first, so its loaded Total is the starting point.
        Try
            With mCONCEPTOS

                Dim DiasTotales As Integer
                DiasTotales = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                '--- Obtengo el valor del salario minimo en base a la fecha de pago.
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                '-----------------------------------------
                '------- Calculo de la base
                '-----------------------------------------
                Dim VeinticincoPuntoCero As Double
                VeinticincoPuntoCero = SalarioMinimo * DiasTotales

                VeinticincoPuntoCero = Decimal.Truncate(VeinticincoPuntoCero)

                Dim oItem As CLS_CONCEPTO
                For Each oItem In mCONCEPTOS
                    If InStr(gPARAMS02.ConceptosPrevisionSocial, oItem.Clave.Trim) Then
                        .Item("49").Total += oItem.Total
                    End If
                Next

            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation days: a capture (Cap1 or 0), or the worker's DiasVacaciones. It runs first because
    ''' c_DVIG_DIAS_TRABAJADOS_ subtracts this total.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Dias As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVAC").Capturado Then
                            If .Item("DVAC").Cap1 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            Else
                                .Item("DVAC").Total = 0
                            End If
                        Else
                            .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Worked days: a capture, or DiasTrabajados minus vacation days. With gPARAMS02.PagoConfianza
    ''' on, types CA, CB and CC at month end are held to 15 when the period has at least 15 days and
    ''' more than 15 were worked. A negative result is clamped to 0.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Dias As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Capturado Then
                            If .Item("DVIG").Cap1 Then
                                .Item("DVIG").Total = .Item("DVIG").Cap1
                            Else
                                .Item("DVIG").Total = 0
                            End If
                        Else
                            If gPARAMS02.PagoConfianza Then
                                If (mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC") And mPERIODO.IsMesFin Then
                                    ' Example: 16 worked days in a 16-day month-end period give
                                    ' 15; 12 worked days with 3 vacation days give 9.
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        .Item("DVIG").Total = 15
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
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOS_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured absences: the total is Cap1 plus the worker's DiasAusentismo, and the Cap1 days are
    ''' taken off DVIG, so this step must run after c_DVIG_DIAS_TRABAJADOS_. Without a capture, the
    ''' total is DiasAusentismo alone and DVIG is untouched.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total -= .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC, with no capture override.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured incapacity: Cap1 alone becomes the total, without adding the worker's own count as
    ''' absences do, and is taken off DVIG. Without a capture, the total is the worker's
    ''' DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Employer social-security provision. Takes rates from the newest dbPORCIMSS row and the
    ''' worker's RIESGO_TRABAJO from gdtREgPATRONALES. Each rate is applied to a daily base times
    ''' DVIG + DVAC + DPEND days, and all items are summed into PIMSP. PROIV keeps one item and
    ''' PROCV is set to 0.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                Dim Pcv_Pat As Double
                Dim Pp_Pat As Double
                Dim Pdp_Pat As Double
                Dim Crp_Pat As Double
                Dim Iv_Pat As Double
                Dim jn As Double
                Dim ivempresa As Double
                Dim Guardes As Double
                Dim CvPatronal As Double
                Dim RiesgoTrabajo As Double
                Dim iguard As Double
                Dim mRows() As DataRow
                Dim dSubsidio As DataRow
                Dim DiasAyudaSubsidio As Double
                Dim Exento As Double
                Dim Tope3 As Double

                jn = gPARAMS02.SalarioMinimoDf
                Exento = jn * 25
                Tope3 = jn * 3


                mRows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If mRows.Length > 0 Then
                    dSubsidio = mRows(0)
                    ' CDbl of a DBNull column throws, so a row with a missing rate ends the method
                    ' in the Catch with PIMSP unchanged.
                    Pcv_Pat = CDbl(dSubsidio("cfp"))
                    Pp_Pat = CDbl(dSubsidio("cpp"))
                    Pdp_Pat = CDbl(dSubsidio("pdp"))
                    Crp_Pat = CDbl(dSubsidio("crpp"))
                    Iv_Pat = CDbl(dSubsidio("ivp"))
                    DiasAyudaSubsidio = CDbl(dSubsidio("guard"))
                    ivempresa = CDbl(dSubsidio("ivst"))
                End If

                mRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If mRows.Length > 0 Then
                    dSubsidio = mRows(0)
                    ' A worker with no matching row in gdtREgPATRONALES gets a risk rate of 0.
                    RiesgoTrabajo = CDbl(dSubsidio("RIESGO_TRABAJO"))
                Else
                    RiesgoTrabajo = 0
                End If

                ' This item uses JN itself as the daily base: JN 100 over 15 days at rate 20 gives
                ' 300.
                CvPatronal = jn * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (Pcv_Pat / 100)
                ' Only SueldoIntegrado above 3 * JN is charged: 500 against 300 leaves 200 per
                ' day.
                If mTRABAJADOR.SueldoIntegrado > Tope3 Then
                    Pp_Pat = (mTRABAJADOR.SueldoIntegrado - Tope3) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (Pp_Pat / 100)
                Else
                    Pp_Pat = 0
                End If

                iguard = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (Pdp_Pat / 100)
                Crp_Pat = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (Crp_Pat / 100)

                RiesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (RiesgoTrabajo / 100)
                ' From 25 * JN upward the base is JN times the ivst factor; below that it is
                ' SueldoIntegrado itself.
                If mTRABAJADOR.SueldoIntegrado >= Exento Then
                    ivempresa = jn * ivempresa * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (Iv_Pat / 100)
                Else
                    ivempresa = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (Iv_Pat / 100)
                End If

                Guardes = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (DiasAyudaSubsidio / 100)


                .Item("PROIV").Total = ivempresa
                .Item("PROCV").Total = 0

                .Item("PIMSP").Total = CvPatronal + Pp_Pat + iguard + Crp_Pat + RiesgoTrabajo + ivempresa + Guardes

            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Employer housing and retirement provision from the newest dbPORCIMSS rates. One item is
    ''' charged on SueldoIntegrado with no cap. Two items use a base capped at JN times ivst once
    ''' SueldoIntegrado reaches 25 * JN. DBNull rates read as 0.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                Dim ComplementarioInfonavit As Double
                Dim Infonavit As Double
                Dim jn As Double
                Dim IVInfonavit As Double
                Dim iv_patron As Double
                Dim Complementario_Patron As Double
                Dim infonavit_patron As Double
                Dim cv_obrero As Double
                Dim Exento As Double
                Dim Tope3 As Double
                Dim mRows() As DataRow
                Dim dSubsidio As DataRow
                jn = gPARAMS02.SalarioMinimoDf
                Exento = jn * 25
                Tope3 = jn * 3

                mRows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If mRows.Length > 0 Then
                    dSubsidio = mRows(0)
                    infonavit_patron = IIf(Not IsDBNull(dSubsidio("retiro")), dSubsidio("retiro"), 0)
                    cv_obrero = IIf(Not IsDBNull(dSubsidio("cvp")), dSubsidio("cvp"), 0)

                    iv_patron = IIf(Not IsDBNull(dSubsidio("APINF")), dSubsidio("APINF"), 0)
                    IVInfonavit = IIf(Not IsDBNull(dSubsidio("ivst")), dSubsidio("ivst"), 0)
                End If

                Infonavit = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (infonavit_patron / 100)


                If mTRABAJADOR.SueldoIntegrado >= Exento Then
                    Complementario_Patron = jn * IVInfonavit * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (cv_obrero / 100)
                    ComplementarioInfonavit = jn * IVInfonavit * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (iv_patron / 100)
                Else
                    Complementario_Patron = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (cv_obrero / 100)
                    ComplementarioInfonavit = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (iv_patron / 100)
                End If


                .Item("PINFP").Total = Infonavit + Complementario_Patron + ComplementarioInfonavit

            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accrues the year-end bonus each period: dias_aguinaldo for the worker type and seniority,
    ''' divided by 365, times days paid and SueldoDiario. Example: 15 bonus days, 15 days paid and
    ''' SueldoDiario 365 give 225. With no matching row, AGUI is 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' DateDiff by year counts calendar-year boundaries crossed, and 1 is added, so
                ' hiring late in one year with a period early in the next gives 2.
                ' p_21_PRIMA_VACACIONAL_ instead counts whole 365-day spans.
                Dim antiguedad As Integer = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, _
                                                mPERIODO.FechaFinal, _
                                                FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)
                Dim dias_aguinaldo As Integer
                Dim AGUI As Double
                Dim dataro() As DataRow
                ' antiguedad is compared as quoted text in this filter.
                dataro = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If dataro.Length > 0 Then
                    dias_aguinaldo = CType(dataro(0)("dias_aguinaldo"), Int32)
                    AGUI = (dias_aguinaldo / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = AGUI
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same accrual as c_AGUI_PROVISION_AGUINALDO_, using dias_vacaciones. CInt of a DBNull value
    ''' throws and ends in the Catch with PVAC unchanged.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim antiguedad As Integer = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, _
                                               mPERIODO.FechaFinal, _
                                               FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)
                Dim dias_vacaciones As Integer
                Dim PVAC As Double
                Dim dataro() As DataRow
                dataro = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If dataro.Length > 0 Then
                    dias_vacaciones = CInt(dataro(0)("dias_vacaciones"))
                    PVAC = (dias_vacaciones / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = PVAC
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 2 percent of SueldoIntegrado times DVIG + DVAC days, without DPEND: 500 * 15 * 0.02 = 150.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim sar As Double
                sar = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total)
                sar = sar * 0.02
                .Item("SAR").Total = sar
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets PERC and sums every concept of type P that is flagged Totaliza. Calling it again
    ''' after later steps picks up their changes.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oClsConcepto As CLS_CONCEPTO
            mCONCEPTOS.Item("PERC").Total = 0
            For Each oClsConcepto In mCONCEPTOS
                If oClsConcepto.TipoConcepto.Trim = "P" And oClsConcepto.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += oClsConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets DEDU and sums every concept of type D that is flagged Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oClsConcepto As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each oClsConcepto In mCONCEPTOS
                If oClsConcepto.TipoConcepto.Trim = "D" And oClsConcepto.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += oClsConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay for TARJETA or CHEQUE workers, compared in upper case: PERC - DEDU. Other pay types
    ''' leave CHEQ alone.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay for EFECTIVO workers: PERC - DEDU. Other pay types leave TOTA alone.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCONCEPTOS.Item("TOTA").Total = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets EXEN afresh as the sum of Exento over every concept of any type, replacing the EX
    ''' additions made by the earning methods.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Exento As Double
            Dim oClsConcepto As CLS_CONCEPTO
            Exento = 0
            For Each oClsConcepto In mCONCEPTOS
                Exento += oClsConcepto.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = Exento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets PGR1, PGR2 and PGR3 outright from the Gravado of concepts with Reglamento 80, 86 and
    ''' 79. Amounts added to these totals earlier in the run do not carry over, and concepts with
    ''' other Reglamento values are left out.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim ConceptoGravado1 As Double = 0.0R
            Dim ConceptoGravado2 As Double = 0.0R
            Dim ConceptoGravado3 As Double = 0.0R
            Dim oClsConcepto As CLS_CONCEPTO

            For Each oClsConcepto In mCONCEPTOS
                Select Case oClsConcepto.Reglamento
                    Case 80 : ConceptoGravado1 += oClsConcepto.Gravado
                    Case 86 : ConceptoGravado2 += oClsConcepto.Gravado
                    Case 79 : ConceptoGravado3 += oClsConcepto.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = ConceptoGravado1

            mCONCEPTOS.Item("PGR2").Total = ConceptoGravado2

            mCONCEPTOS.Item("PGR3").Total = ConceptoGravado3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For each concept of type P flagged Totaliza with a nonzero Total whose key followed by a
    ''' comma occurs in gPARAMS02.Conceptos2pSn, adds its Total times
    ''' gPARAMS02._2PorcientoSobreNomina. Example: a rate of 0.03 on a Total of 6000 adds 180.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mStr As String
            Dim oClsConcepto As CLS_CONCEPTO
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each oClsConcepto In mCONCEPTOS
                mStr = oClsConcepto.Clave.Trim & ","
                If InStr(gPARAMS02.Conceptos2pSn, mStr) And oClsConcepto.TipoConcepto.Trim = "P" _
                    And Not (oClsConcepto.Total = 0) And oClsConcepto.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total += oClsConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    '--- Finalizar el ciclo
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Used for a worker whose CalcularNomina is off. Copies the incapacity, vacation and
        ' absence counts, and zeroes the net-pay field for the pay type: CHEQ for TARJETA or
        ' CHEQUE, TOTA for any other.
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    '------------ Funciones Privadas.
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds one concept's taxable part, Total - Exento, to PGR1, PGR2 or PGR3 according to its
        ' Reglamento of 80, 86 or 79; any other value adds nothing.
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80 : mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86 : mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79 : mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnSALDOsDEDUCCIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' For each concept with IsManejaSaldo: a capture takes a positive Cap1 or else 0; without
        ' a capture, CalculaSaldoConcepto runs with the negation of IsRestaSaldo as its third
        ' argument.
        Try
            Dim oCLS_CONCEPTO As CLS_CONCEPTO
            For Each oCLS_CONCEPTO In mCONCEPTOS

                If oCLS_CONCEPTO.IsManejaSaldo Then
                    If oCLS_CONCEPTO.Capturado Then
                        If oCLS_CONCEPTO.Cap1 > 0 Then
                            oCLS_CONCEPTO.Total = oCLS_CONCEPTO.Cap1
                        Else
                            oCLS_CONCEPTO.Total = 0
                        End If
                    Else
                        CalculaSaldoConcepto(oCLS_CONCEPTO, mSALDOS, Not oCLS_CONCEPTO.IsRestaSaldo)
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.fnSALDOsDEDUCCIONES : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                   ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        ' First pass over deductions, meaning concepts of type D in any letter case. A capture
        ' takes the first nonzero of Cap1, Cap2 and Cap3, or 0. An uncaptured balance concept goes
        ' to fnCALCULaSALDoCONCEPTo with Operacion when AplicaSaldos is set. Exento and Gravado
        ' are zeroed on every deduction.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS

                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "D") Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    '#####################################################################################################
    '##################################################### Termina las Nómina Convencional
    '#####################################################################################################
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
       , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
       , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Full-period run. Order: day counts; earnings; PERC, EXEN and PGR totals; the deduction
        ' pass and the specific deductions; provisions; final PERC, DEDU and net pay; rounding;
        ' and last the payroll-percent and social-welfare sums. A worker with CalcularNomina off
        ' gets only c_NO_CALCULADO_INCAPACITADO.
        Try
            With mTRABAJADOR
                If .CalcularNomina Then
                    With Me
                        '------------------------ Dias Trabajados
                        .c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' DVAC has just been set, and DVIG subtracts it; absences and incapacity
                        ' must come after DVIG because they subtract from it in turn.
                        .c_DVIG_DIAS_TRABAJADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '------------------------ Percepcione.
                        .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Earnings run in key order. p_45_VALES_DESPENSA_ and p_42_FONDO_AHORRO_
                        ' come after p_05_DIAS_PENDIENTES_ and p_14_RETROACTIVO_ because they use
                        ' the 05 and 14 totals.
                        .p_02_SEPTIMO_DIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                        .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_16B_PRESTAMO_EMPLEADO_MES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        .p_22_BONOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_39_TIEMPO_EXTRA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' These totals are rebuilt before the tax step, so the tax sees PGR1 built
                        ' from every earning's Gravado.
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        ' The general deduction pass runs first so the specific d_ methods below
                        ' can replace its totals. A Tabla_Ispt of 99 then selects d_51_ISPT_; any
                        ' other key selects d_51_ISPT_SegunTabla.
                        Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        '------------------------ Deducciones
                        If (mPERIODO.Tabla_Ispt.Trim = "99") Then .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) Else .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_51D_AJUSTE_ISR_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Order inside this block matters: d_55_PENSION_ALIMENTICIA_ reads 51, 51A
                        ' and 52, and d_66_POLIZA_SEGURO_INFONAVIT_ reads 56.
                        .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_53A_CUOTA_SINDICAL_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56_PRESTAMOS_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_57_SAM_CLUB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_63A_PRESTAMO_CAJA_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        .d_64C_VENTAS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_65C_CITY_CLUB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_66_POLIZA_SEGURO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_69_UNIFORMES_SOFT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_71A_PRESTAMO_EMPRESA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_72_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_75_PROMO_BIEN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_76_IMAGEN_DENTAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_77_IMP_ELIZONDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_80_VENTA_COLABORADORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        '------------------------ Calculos
                        .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Provisions read only day counts and rates, so they do not change PERC or
                        ' DEDU for net pay.
                        .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' PERC is summed again so that changes made during deductions, such as
                        ' d_53_VALES_DESPENSA_ replacing 45, reach net pay.
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '------------------------ Ajuste y Redonde
                        .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' These run after rounding and read earnings only; c_49_PREVISION_SOCIAL_
                        ' adds to whatever 49 already holds.
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End With
                Else
                    Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Year-end bonus run. Only concept 30 is computed, then the totals, the main tax on PGR1
    ''' through d_51_ISPT_ whatever the table key, the extra taxes that d_51x_REGLAMENTO_86_ and
    ''' d_51xx_REGLAMENTO_79_ add to 51, alimony and net pay. Net pay is then truncated through
    ''' d_AJUS_AJUSTES_ rather than rounded.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
   , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    '-----------------------------------------------------
                    ' Calculo de conceptos para Aguinaldo
                    '-----------------------------------------------------
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Both extra-tax steps add to 51 after d_51_ISPT_ has set it, so they must
                    ' stay after it.
                    Call .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '------------------------ Deducciones
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '------------------------ Ajuste y Redonde
                    .d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_SYMENIX.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund return run: p_71_DEVOLUCION_FONDO_AHORRO_, then totals and net pay. No
    ''' deduction, tax or rounding step runs.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    '-----------------------------------------------------
                    ' Calculo de conceptos para Fondo de Ahorro
                    '-----------------------------------------------------
                    '------------------------ PERCEPCIONES -------------------------------------------------------

                    .p_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '------------------------ Deducciones--------------------------------------------------------
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_OBBEREN.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU


    End Sub
    ''' <summary>
    ''' Special-period run: only the totals and CHEQ are recomputed from concepts already loaded.
    ''' TOTA is not computed, and nothing at all happens when CalcularNomina is off.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
               , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me

                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '------------------------ Deducciones
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
