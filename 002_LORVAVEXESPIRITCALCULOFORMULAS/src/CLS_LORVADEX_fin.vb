' Computes the concepts of one worker's termination settlement. Each p_ method fills a perception,
' each d_ method a tax or deduction, and each c_ method day counts, exemptions or net totals, all
' by reading and writing entries of one shared concept collection keyed by code. Most concepts
' follow one pattern: when the concept is captured, the first non-zero of Cap1, Cap2 or Cap3 sets
' the amount; otherwise a formula uses worker, period, settlement or accumulated data. Perceptions
' split their Total into Exento and Gravado and add to running accumulators such as PGR1, PGR2 and
' EXEN with +=, so each method must run once, in the order ProcesarCalculoFiniquito fixes. Every
' public method catches its own exceptions and shows them in a MessageBox, so a failing concept
' leaves its entries partly written and the sequence goes on.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports procnasa.procesos.MOD_DATOS
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FORMULAS_NOMINA
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_TABLAS_IMPUESTOS
''' <summary>
''' Metodos del calculo de nomina y sus conceptos
''' </summary>
''' <remarks></remarks>
Partial Public Class CLS_LORVADEX_fin
    Inherits CLS_LORVADEX
#Region "CARGA"
    ''' <summary>
    ''' Overtime, split into exempt and taxable parts. Code 10 pays twice the hourly rate (daily
    ''' wage / 8) and code 11 three times that rate. Codes 17 and 18 pay twice the full daily wage
    ''' per unit of Cap1. For 10, 17 and 18 half the amount is exempt, but their exempt parts share
    ''' the single limit TOPE1, and whatever stays taxable goes to PGR1. Only 10, 11 and EX10 are
    ''' cleared at the start, so 17, 18, EX17 and EX18 start from the values already in the
    ''' collection.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

        With mCONCEPTOS
            Dim vMULT As Integer, vHrsDia As Double, vHrsSem As Double, Hrs10Trab As Double, Hrs15Trab As Double, Hrs17Trab As Double, Hrs18Trab As Double
            Dim vsalariominimo As Double, vTotal As Double
            Dim TOPE1 As Double, TOPE2 As Double, vIMPORTE1 As Double, vIMPORTE2 As Double
            Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR, Periodo As CLS_PERIODO = mPERIODO
            ' Clearing these before the capture tests means that a code which is not captured ends
            ' with a zero total, and EX10 then adds nothing to EXEN below.
            .Item("10").Total = 0
            .Item("11").Total = 0
            .Item("EX10").Total = 0
            ' The hours captured for code 10 pick the multiplier: fewer than 9 gives 1 and 9 or
            ' more gives 2, so TOPE1 is five or ten minimum wages. The same vMULT also sets the
            ' limit used for 17 and 18.
            vMULT = IIf(.Item("10").Cap1 < 9, 1, 2)
            If .Item("10").Capturado Then
                vsalariominimo = GetSalarioMinimo_(Trabajador, Periodo)
                TOPE1 = vsalariominimo * 5 * vMULT
                ' Example: a daily wage of 400 and 4 hours give 400 / 8 * 2 * 4 = 400.
                .Item("10").Total = (Trabajador.SueldoDiario / 8) * 2 * .Item("10").Cap1
                ' A worker earning the minimum wage or less gets the whole amount exempt, and
                ' nothing is added to PGR1. The same salary test is repeated for 17 and 18, so
                ' either all three codes are fully exempt or all three share TOPE1.
                If Trabajador.SueldoDiario <= vsalariominimo Then
                    .Item("EX10").Total = .Item("10").Total
                    .Item("10").Exento = .Item("10").Total
                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                Else
                    ' Example: minimum wage 100 with fewer than 9 hours gives TOPE1 = 500. For a
                    ' total of 400 the half is 200, which fits, so 200 is exempt and 200 goes to
                    ' PGR1. For a total of 1,200 the half (600) exceeds 500, so the else branch
                    ' exempts 500 and adds 700 to PGR1.
                    If (.Item("10").Total / 2) <= TOPE1 Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the limit only TOPE1 itself is exempt, and the whole remainder of
                        ' the total is taxable.
                        .Item("EX10").Total = TOPE1
                        .Item("PGR1").Total += .Item("10").Total - TOPE1
                        .Item("10").Exento = TOPE1
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If
            End If
            If .Item("11").Capturado Then
                ' Code 11 has no exempt part; all of its amount goes to PGR1.
                .Item("11").Total = (Trabajador.SueldoDiario / 8) * 3 * .Item("11").Cap1
                .Item("PGR1").Total += .Item("11").Total
                .Item("11").Exento = 0
                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
            End If
            If .Item("17").Capturado Then
                vsalariominimo = GetSalarioMinimo_(Trabajador, Periodo)
                TOPE1 = vsalariominimo * 5 * vMULT
                ' Unlike code 10, Cap1 here is multiplied by the full daily wage, not by the
                ' hourly rate.
                .Item("17").Total = Trabajador.SueldoDiario * 2 * .Item("17").Cap1
                If Trabajador.SueldoDiario <= vsalariominimo Then
                    .Item("EX17").Total = .Item("17").Total
                    .Item("17").Exento = .Item("17").Total
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                Else
                    ' The limit left for 17 is TOPE1 minus what code 10 already exempted. Example:
                    ' TOPE1 500, EX10 200 and a total of 800. The half is 400, and 400 + 200 >
                    ' 500, so EX17 = 300 and 500 goes to PGR1.
                    If (.Item("17").Total / 2) + .Item("EX10").Total <= TOPE1 Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = TOPE1 - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                        .Item("17").Exento = TOPE1 - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If
            End If
            If .Item("18").Capturado Then
                vsalariominimo = GetSalarioMinimo_(Trabajador, Periodo)
                TOPE1 = vsalariominimo * 5 * vMULT
                .Item("18").Total = Trabajador.SueldoDiario * 2 * .Item("18").Cap1
                If Trabajador.SueldoDiario <= vsalariominimo Then
                    .Item("EX18").Total = .Item("18").Total
                    .Item("18").Exento = .Item("18").Total
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                Else
                    ' Code 18 can use only what remains after both EX10 and EX17. This is why 10
                    ' and 17 must be computed before it.
                    If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= TOPE1 Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        .Item("EX18").Total = TOPE1 - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                        .Item("18").Exento = TOPE1 - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If
            End If
            ' EXEN is a running total shared with the other concepts, so these lines add to it
            ' rather than set it.
            .Item("EXEN").Total += .Item("EX10").Total
            .Item("EXEN").Total += .Item("EX17").Total
            .Item("EXEN").Total += .Item("EX18").Total
        End With
        Catch ex As Exception
            ' The error is shown and swallowed. The function returns with whatever entries were
            ' already written, and the caller continues with the next concept.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Sunday premium: days × daily wage × the configured PrimaDominical rate. The exempt part is
    ''' capped at one minimum wage per Sunday, and the excess goes to PGR1. Cap2 days take
    ''' precedence over Cap1 days. Only the Cap1 path checks the exclusion lists and the worker's
    ''' rest days.
    ''' </summary>
    Public Overrides Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        Dim vsalariominimo As Double
        Dim Periodo As CLS_PERIODO = mPERIODO
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        With CONCEPTOS
            ' The block runs when 19 is flagged or when either day field is set, so a non-zero
            ' Cap1 or Cap2 counts as a capture.
            If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                If CONCEPTOS.Item("19").Cap2 <> 0 Then
                    .Item("19").Total = .Item("19").Cap2 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    vsalariominimo = GetSalarioMinimo_(Trabajador, Periodo)
                    ' Example: Cap2 = 2 Sundays, wage 600 and rate 0.25 give 300. The limit is 2 ×
                    ' minimum wage 100 = 200, so EX19 = 200 and 100 goes to PGR1. At a wage of 300
                    ' the total is 150, which is below the limit and fully exempt.
                    If .Item("19").Total > (vsalariominimo * .Item("19").Cap2) Then
                        .Item("EX19").Total = vsalariominimo * .Item("19").Cap2
                        .Item("PGR1").Total += .Item("19").Total - (vsalariominimo * .Item("19").Cap2)
                        .Item("19").Exento = vsalariominimo * .Item("19").Cap2
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                ' Cap1 is used only when Cap2 is zero.
                ElseIf .Item("19").Cap1 <> 0 Then
                    ' InStr looks for the worker's trimmed type, department or position as a
                    ' substring of the configured list. Any match returns before the premium, its
                    ' exempt part or the EXEN update is written.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, Trabajador.TipoTrabajador.Trim) Then Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, Trabajador.ClaveDepartamento.Trim) Then Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, Trabajador.ClavePuesto.Trim) Then Exit Function
                    ' A worker whose rest day is Sunday, in either rest slot, gets no premium from
                    ' Cap1.
                    If Trabajador.Descanso1.Trim = "DOMINGO" Or Trabajador.Descanso2.Trim = "DOMINGO" Then Exit Function
                    .Item("19").Total = .Item("19").Cap1 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    vsalariominimo = GetSalarioMinimo_(Trabajador, Periodo)
                    If .Item("19").Total > (vsalariominimo * .Item("19").Cap1) Then
                        .Item("EX19").Total = vsalariominimo * .Item("19").Cap1
                        .Item("PGR1").Total += .Item("19").Total - (vsalariominimo * .Item("19").Cap1)
                        .Item("19").Exento = vsalariominimo * .Item("19").Cap1
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                End If
            End If
            ' EXEN takes the computed EX19 here. When EX19 is captured, the override below changes
            ' only EX19 itself, not the EXEN or PGR1 values already updated.
            .Item("EXEN").Total += .Item("EX19").Total
            If .Item("EX19").Capturado Then
                If .Item("EX19").Cap1 <> 0 Then
                    .Item("EX19").Total = .Item("EX19").Cap1
                ElseIf .Item("EX19").Cap2 <> 0 Then
                    .Item("EX19").Total = .Item("EX19").Cap2
                ElseIf .Item("EX19").Cap3 <> 0 Then
                    .Item("EX19").Total = .Item("EX19").Cap3
                ElseIf .Item("EX19").Cap1 = 0 Then
                    .Item("EX19").Total = 0
                Else

                    'FORMULA
                    .Item("EX19").Total = 0
                    '---------------------------
                End If
                Exit Function
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' CALCULO DE VACACIONES
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        With CONCEPTOS
            ' Vacations paid in this settlement. Only a captured code 20 is recomputed: Cap1 is a
            ' number of days paid at the daily wage, and Cap2 and Cap3 are amounts. Without a
            ' capture, the Total already in the collection is used.
            If .Item("20").Capturado Then
                If .Item("20").Cap1 <> 0 Then
                    .Item("20").Total = .Item("20").Cap1 * Trabajador.SueldoDiario
                    ' The day count is copied to DVAC.Cap1. c_DVAC_DIAS_VACACIONES_ runs earlier
                    ' in ProcesarCalculoFiniquito, so within that pass this does not change
                    ' DVAC.Total.
                    .Item("DVAC").Cap1 = .Item("20").Cap1
                ElseIf .Item("20").Cap2 <> 0 Then
                    .Item("20").Total = .Item("20").Cap2
                ElseIf .Item("20").Cap3 <> 0 Then
                    .Item("20").Total = .Item("20").Cap3
                Else
                    'FORMULA
                    .Item("20").Total = 0
                    '---------------------------
                End If
            End If
            ' This runs whether or not the code is captured, so the whole Total is added to PGR1
            ' as taxable, with no exempt part.
            .Item("PGR1").Total += .Item("20").Total
            .Item("20").Exento = 0
            .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
        End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' HAY QUE derecho a proporcionales
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        With CONCEPTOS
            Dim vFechaInicio As Date, vFechaFin As Date, Dias As Integer, vDiasVac As Double, vTotalVac As Double
            Dim vpv As Double
            ' Proportional vacations. The capture fields are used the other way round from code
            ' 20: here Cap1 is an amount and Cap2 is days multiplied by the daily wage.
            If .Item("20A").Capturado Then
                If .Item("20A").Cap1 <> 0 Then
                    .Item("20A").Total = .Item("20A").Cap1
                ElseIf .Item("20A").Cap2 <> 0 Then
                    .Item("20A").Total = .Item("20A").Cap2 * Trabajador.SueldoDiario
                Else
                    'FORMULA
                    .Item("20A").Total = 0
                    '---------------------------
                End If
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            Else
                ' Without a capture, the counted span runs from the last anniversary of the hire
                ' date, as fnUltimoAniversario finds it relative to today's date, up to the
                ' termination date.
                vFechaInicio = fnUltimoAniversario(Trabajador.FechaIngreso)
                ' If the termination falls before that anniversary, the start moves back one year
                ' so that it precedes the termination date.
                If Trabajador.FechaBaja < vFechaInicio Then vFechaInicio = DateAdd(DateInterval.Year, -1, vFechaInicio)
                ' The +1 counts both the start day and the termination day. Example: a start of
                ' March 15 and termination on May 23 give 69 + 1 = 70 days.
                Dias = DateDiff(DateInterval.Day, vFechaInicio, Trabajador.FechaBaja) + 1
                ' Vacation days earned per calendar day. Example: 12 days a year over 70 days
                ' gives 12 / 365 * 70 ≈ 2.30 days; at a daily wage of 500 that is about 1,151.
                vDiasVac = (Trabajador.PrestacionVacaciones / 365)
                vTotalVac = (vDiasVac * Dias)
                vpv = ((vTotalVac * Trabajador.SueldoDiario) + .Item("20A").Total) * (Trabajador.PrestacionPrimaVacacional / 100)
                ' Cap1 keeps the fractional day count. The amount is added to PGR1 and is entirely
                ' taxable.
                .Item("20A").Cap1 = vTotalVac
                .Item("20A").Total = (vTotalVac * Trabajador.SueldoDiario)
                .Item("PGR1").Total += (vTotalVac * Trabajador.SueldoDiario)
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' CALCULO AGUINALDOS
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Year-end bonus. A capture sets the amount directly. Otherwise it is prorated from
        ' January 1 of the termination year, or from the
        ' hire date if later. The exemption below applies either way.
        Try

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim Dias As Integer, TiempoLaborado As Integer, tbl1 As DataTable
        Dim vAguinaldoDiario As Double, vAguinaldoProp As Double, FechaInicio As Date
        Dim FechaFin As Date, Filas() As DataRow, Filtro As String, vResto As Integer
        Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR, Periodo As CLS_PERIODO = mPERIODO
        With CONCEPTOS
            If .Item("30").Capturado Then
                If .Item("30").Cap1 <> 0 Then
                    .Item("30").Total = .Item("30").Cap1
                ElseIf .Item("30").Cap2 <> 0 Then
                    .Item("30").Total = .Item("30").Cap2
                ElseIf .Item("30").Cap3 <> 0 Then
                    .Item("30").Total = .Item("30").Cap3
                Else
                    .Item("30").Total = 0
                End If
            Else

                FechaInicio = New Date(Trabajador.FechaBaja.Year, 1, 1)
                If Trabajador.FechaIngreso >= FechaInicio Then
                    FechaInicio = mTRABAJADOR.FechaIngreso
                End If
                ' Absences of types F and S between the start date and the termination are
                ' subtracted from the days. When the worker has no absence table, vResto stays at
                ' zero.
                tbl1 = Trabajador.GetAusentismos
                If Not tbl1 Is Nothing Then
                    ' The dates are written as MM/dd/yyyy between # signs, which is the literal
                    ' date form a DataTable.Select filter expects.
                    Filtro = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & _
                           "#) AND (fecha_ausentismo<=#" & Format(Trabajador.FechaBaja, "MM/dd/yyyy") & _
                           "#) AND (tipo_ausentismo IN ('F','S'))"
                    Filas = tbl1.Select(Filtro)
                    vResto = Filas.Length
                End If
                ' Example: start January 1 and termination March 1 of a non-leap year, with two
                ' absences. DateDiff gives 59, minus 2 is 57, and the +1 below makes 58 days.
                Dias = DateDiff(DateInterval.Day, FechaInicio, Trabajador.FechaBaja)
                Dias = Dias - vResto
                ' A termination before the start date yields zero days instead of a negative
                ' count.
                If Trabajador.FechaBaja >= FechaInicio Then
                    Dias = Dias + 1
                Else : Dias = 0
                End If
                ' Example: 15 bonus days a year over 58 days gives 15 / 365 * 58 ≈ 2.38 days. At a
                ' daily wage of 400 that is about 953, and Cap1 keeps the 2.38 days.
                vAguinaldoDiario = (Trabajador.PrestacionAguinaldo / 365)
                TiempoLaborado = Dias
                vAguinaldoProp = vAguinaldoDiario * TiempoLaborado
                .Item("30").Total = vAguinaldoProp * Trabajador.SueldoDiario
                .Item("30").Cap1 = vAguinaldoDiario * TiempoLaborado
            End If
            Dim TOPE As Double
            ' The yearly exemption is 30 minimum wages, less what EX30 has already exempted this
            ' year in the annual accumulators. Example: minimum wage 100 and 1,000 already exempt
            ' leave 2,000.
            TOPE = (GetSalarioMinimo_(Trabajador, Periodo) * 30) _
                 - mANUALES.Item("EX30").AcumuladoAnual
            ' A negative remainder is floored at zero, so once the yearly limit is used up the
            ' whole bonus is taxable.
            TOPE = IIf(TOPE < 0, 0, TOPE)
            ' Whichever branch runs, the taxable part goes to PGR2, not PGR1.
            If .Item("30").Total > TOPE Then
                .Item("EX30").Total = TOPE
                .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                .Item("30").Exento = TOPE
                .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
            Else
                .Item("EX30").Total = .Item("30").Total
                .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                .Item("30").Exento = .Item("30").Total
                .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Gratificación de retiro
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

        ' Retirement gratuity. A capture is used only when the settlement key is not F05: Cap1 is
        ' days at the daily wage and Cap2 is an amount. Otherwise the settlement record supplies
        ' the value, tried in the order amount, months, days. If all three are zero, code 32 keeps
        ' its prior values.
        If mCONCEPTOS.Item("32").Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
            If mCONCEPTOS.Item("32").Cap1 <> 0 Then
                mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap1 * mTRABAJADOR.SueldoDiario
            ElseIf mCONCEPTOS.Item("32").Cap2 <> 0 Then
                mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap2
            Else
                mCONCEPTOS.Item("32").Total = 0
            End If
        Else
            ' For keys other than F05 the daily wage is the rate, and Cap1 is set to the number of
            ' days the total represents.
            If mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' A month counts as 30 days. Example: 3 months at a daily wage of 400 give
                    ' Cap1 = 90 and a total of 36,000.
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario

                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            Else

                ' For key F05, whether captured or not, the daily rate comes from 32.Cap3 instead
                ' of the worker's wage, and Cap1 is overwritten with the day count.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mCONCEPTOS.Item("32").Cap3
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mCONCEPTOS.Item("32").Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mCONCEPTOS.Item("32").Cap3
                End If
            End If

        End If
        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Gratificación de retiro
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

        ' Seniority compensation, built like code 32 but without the F05 branch. A capture uses
        ' Cap1 days at the daily wage or a Cap2 amount. Otherwise the settlement's Antiguedad
        ' amount, months (30 days each) or days fill it, tried in that order.
        If mCONCEPTOS.Item("32A").Capturado Then
            If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
            ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                mCONCEPTOS.Item("32A").Total = 0
            End If
        Else
            ' The amount branch works Cap1 back out as days. Example: 20,000 at a daily wage of
            ' 400 gives Cap1 = 50.
            If mFINIQUITO.AntiguedadMonto <> 0 Then
                mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMonto
            ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario

            ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
            End If

        End If
        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' CALCULO PRIMA DE ANTIGUEDAD
    ''' Percepcion exenta
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

        Dim vSueldoMinimo As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR, Periodo As CLS_PERIODO = mPERIODO, Finiquito As CLS_FINIQUITO = mFINIQUITO
        ' Seniority premium. In both the captured and the computed path, the daily wage used is
        ' capped at twice the minimum wage.
        vSueldoMinimo = GetSalarioMinimo_(Trabajador, Periodo)
        With CONCEPTOS
            If .Item("33").Capturado Then
                If .Item("33").Cap1 <> 0 Then
                    ' Example: minimum wage 100 and daily wage 350 make the rate 200, so 10
                    ' captured days give 2,000. At a daily wage of 150 the same 10 days give
                    ' 1,500.
                    If Trabajador.SueldoDiario > vSueldoMinimo * 2 Then
                        .Item("33").Total = .Item("33").Cap1 * (vSueldoMinimo * 2)
                    Else
                        .Item("33").Total = .Item("33").Cap1 * Trabajador.SueldoDiario
                    End If
                ElseIf .Item("33").Cap2 <> 0 Then
                    .Item("33").Total = .Item("33").Cap2
                Else
                    'FORMULA
                    .Item("33").Total = 0
                    '-----------------------
                End If
            Else
                ' Without a capture, the total is rate × Finiquito.PrimaAntiguedad ×
                ' Trabajador.Antiguedad, and Cap1 holds PrimaAntiguedad. Example: rate 200, 12 and
                ' 5 give 12,000. No exempt split is made here; c_EXENTOS_INDEMNIZACION_ makes it
                ' later together with 32 and 32A.
                If Trabajador.SueldoDiario > vSueldoMinimo * 2 Then
                    .Item("33").Cap1 = Finiquito.PrimaAntiguedad
                    .Item("33").Total = vSueldoMinimo * 2 * Finiquito.PrimaAntiguedad * Trabajador.Antiguedad

                Else
                    .Item("33").Cap1 = Finiquito.PrimaAntiguedad
                    .Item("33").Total = Trabajador.SueldoDiario * Finiquito.PrimaAntiguedad * Trabajador.Antiguedad
                End If
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Grocery vouchers. The amount is either captured or prorated from a monthly default over the
    ''' payroll days, and is then rounded to a whole number. Its exempt part is limited to one
    ''' minimum wage per payroll day. Results are written to 45, EX49, 49 and the EXEN and PGR1
    ''' accumulators.
    ''' </summary>
    Public Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        With mCONCEPTOS
            Dim DiasNomina As Double, SuelMinGDF As Double, SuelMinGDFVD As Double, DiasMes As Double
            Dim vValesDesp As Double, TOPE As Double, vVDNoG As Double
            Dim Periodo As CLS_PERIODO = mPERIODO, Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            ' Payroll days are the DVIG, DVAC and DPEND totals, so those day concepts must be
            ' computed before this runs.
            DiasNomina = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
            SuelMinGDF = GetSalarioMinimo_(Trabajador, Periodo)
            ' The monthly ceiling for computed vouchers is the minimum wage times 15.2, rounded to
            ' whole units. Captured amounts are not held to this ceiling.
            SuelMinGDFVD = SuelMinGDF * 15.2
            SuelMinGDFVD = Round(SuelMinGDFVD, 0)
            If .Item("45").Capturado Then
                If .Item("45").Cap1 <> 0 Then
                    vVDNoG = .Item("45").Cap1
                ElseIf .Item("45").Cap2 <> 0 Then
                    vVDNoG = .Item("45").Cap2
                ElseIf .Item("45").Cap3 <> 0 Then
                    vVDNoG = .Item("45").Cap3
                Else
                    vVDNoG = 0
                End If
            Else
                Dim vImpDefault As Double
                ' Workers whose type starts with S use the ValesDespensaSc default; all others use
                ' ValesDespensaCc.
                If Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    vImpDefault = gPARAMS02.ValesDespensaSc
                Else
                    vImpDefault = gPARAMS02.ValesDespensaCc
                End If

                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Position 0101 gets a flat 100 regardless of days. Type CA prorates a monthly
                ' 1,150. All others prorate the default by payroll days over the days in the
                ' period's starting month. Example: default 900, a 30-day month and 15 days give
                ' 450.
                If Trabajador.ClavePuesto.Trim = "0101" Then
                    vVDNoG = 100
                ElseIf Trabajador.TipoTrabajador.Trim = "CA" Then
                    vVDNoG = (1150 / DiasMes) * DiasNomina
                Else
                    vVDNoG = (vImpDefault / DiasMes) * DiasNomina
                End If
                ' Example: minimum wage 100 gives a ceiling of 1,520, so a prorated 1,600 is cut
                ' to 1,520.
                If vVDNoG > SuelMinGDFVD Then vVDNoG = SuelMinGDFVD
            End If
            ' Rounding keeps the integer part and adds one only when the fraction is above 0.5:
            ' 123.51 becomes 124, but 123.5 stays 123. Decimal.Truncate cuts toward zero.
            If vVDNoG - CDbl(Decimal.Truncate(CDec(vVDNoG))) > 0.5 Then
                vVDNoG = CDbl(Decimal.Truncate(CDec(vVDNoG)) + 1)
            Else
                vVDNoG = CDbl(Decimal.Truncate(CDec(vVDNoG)))
            End If
            .Item("45").Total = vVDNoG
            ' The same variable is reused as the exemption limit: minimum wage × payroll days.
            ' Example: 100 × 15 = 1,500, so vouchers of 1,200 are fully exempt, while 1,800 exempt
            ' 1,500 and add 300 to PGR1.
            SuelMinGDFVD = SuelMinGDF * DiasNomina
            TOPE = IIf(.Item("45").Total <= SuelMinGDFVD, .Item("45").Total, SuelMinGDFVD)
            .Item("EX49").Total = TOPE
            .Item("EXEN").Total += .Item("EX49").Total
            .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
            ' Code 49 is updated with += and keeps any amount it already held.
            .Item("49").Total += .Item("45").Total
            .Item("49").Exento += TOPE
            .Item("49").Gravado += .Item("45").Total - TOPE
            ' A captured EX49 replaces the exempt total only after EXEN, PGR1 and 49 have been
            ' updated from the computed TOPE, so those keep the computed split.
            If .Item("EX49").Capturado Then
                If .Item("EX49").Cap1 <> 0 Then
                    .Item("EX49").Total = .Item("EX49").Cap1
                ElseIf .Item("EX49").Cap2 <> 0 Then
                    .Item("EX49").Total = .Item("EX49").Cap2
                ElseIf .Item("EX49").Cap3 <> 0 Then
                    .Item("EX49").Total = .Item("EX49").Cap3
                ElseIf .Item("EX49").Cap1 = 0 Then
                    .Item("EX49").Total = 0
                Else

                    'FORMULA
                    .Item("EX49").Total = 0
                    '---------------------------
                End If
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Diferencia por tipo de cambio 
    ''' 70 C DIFERENCIA TIPO DE CAMBIO
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        With mCONCEPTOS

            ' Exchange-rate difference. A capture takes Cap1 as the amount. The total, whether
            ' captured or already present, is fully taxable and added to PGR1.
            If .Item("70").Capturado Then
                .Item("70").Total = .Item("70").Cap1
            End If
            .Item("PGR1").Total += .Item("70").Total
            .Item("70").Exento = 0
            .Item("70").Gravado = .Item("70").Total - .Item("70").Exento
        End With
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Area de Deducciones - Impuestos"
    ''' <summary>
    ''' Calculo del impuesto sobre el producto del trabajo
    ''' con tablas 2008
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

        Dim DiasNomina As Double, IngGra As Double, vSumSueIMSS As Double
        Dim vTDOb1 As Double, vIsptTAC As Double, vIsptDon As Double
        Dim vIsptQui As Double, vImpFec As Double
        Dim vImpFecF06 As Double, dtFec As Data.DataTable
        Dim vCreditoNA As Double, vImpSubs As Double, vImpNA As Double
        Dim vIsptAnual As Double, SintIsptAnual As Double
        Dim vSumRenEsp As Double, parImpNomAd As Double
        Dim RenEspGra As Double, vSueMon As Double, fnTope As Double
        Dim vIspt51x2 As Double, vIspt115x2 As Double, vISPT55xDonXBi As Double
        Dim vIsptAux As Double, vISPT52xDonXBi As Double, vIsptOriginal As Double
        Dim Ispt51_51A As Double, P9Proporcional As Double, vCoutaFija As Double
        Dim vLimiteInferior As Double, vImpuesto As Double

        '********************
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR, Periodo As CLS_PERIODO = mPERIODO

        With CONCEPTOS
            ' Capturing any one of 51, 51A, IMP1 or CRED switches the whole tax calculation to
            ' manual values. 51 and 51A fall back to zero when none of their Cap fields is set,
            ' while CRED and IMP1 keep their current Total in that case.
            If .Item("51").Capturado Or .Item("51A").Capturado Or .Item("IMP1").Capturado Or .Item("CRED").Capturado Then
                If .Item("51").Cap1 <> 0 Then
                    .Item("51").Total = .Item("51").Cap1
                Else
                    If .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    Else
                        If .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        Else
                            .Item("51").Total = 0
                        End If
                    End If
                End If
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                Else
                    If .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    Else
                        If .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        Else
                            .Item("51A").Total = 0
                        End If
                    End If
                End If
                'Capturado MANUAL
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    If .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    Else
                        If .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If
                    End If
                End If

                If .Item("IMP1").Cap1 <> 0 Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    If .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    Else
                        If .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If
                End If
            Else
                ' Tax is computed on a monthly running basis. The base is the current taxable
                ' perceptions plus what earlier payrolls of the month accumulated, and the tax and
                ' credit already applied this month are subtracted further down.
                DiasNomina = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                vTDOb1 = mANUALES.Item("DVIG").AcumuladoMensual _
                         + mANUALES.Item("DPEND").AcumuladoMensual _
                         + mANUALES.Item("DVAC").AcumuladoMensual
                'MESES PREVIOS
                If Periodo.IsMesInicio Then
                    ' At the first payroll of a month nothing accumulated is added.
                    IngGra = .Item("PGR1").Total

                Else
                    IngGra = .Item("PGR1").Total + _
                        mANUALES.Item("PGR1").AcumuladoMensual
                End If
                ' A captured PGR1 replaces both the taxable total and the base: the amount is
                ' divided by the payroll days and multiplied by 30.4166. Example: 3,000 over 15
                ' days gives 200 × 30.4166 ≈ 6,083.32.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    IngGra = .Item("PGR1").Total / DiasNomina * 30.4166
                Else
                    If .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        IngGra = .Item("PGR1").Total / DiasNomina * 30.4166
                    Else
                        If .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            IngGra = .Item("PGR1").Total / DiasNomina * 30.4166
                        End If
                    End If
                End If
                Dim Imp As CLS_TABLAS_IMPUESTOS, SubEm As CLS_TABLAS_IMPUESTOS
                ' Both rows are looked up with the same base: GetTablaImpuestos113 for the tax
                ' bracket and GetTablaImpuestos115 for the credit.
                Imp = GetTablaImpuestos113(IngGra)
                SubEm = GetTablaImpuestos115(IngGra)
                ' vCoutaFija holds the bracket's lower limit and vIspt51x2 its fixed fee. The tax
                ' is (base − lower limit) × excess rate % + fixed fee. Example: base 6,000, lower
                ' limit 5,000, rate 10 and fee 300 give 400.
                vCoutaFija = Imp.LimiteInferior
                vIspt51x2 = Imp.CuotaFija
                vIsptAnual = ((IngGra - vCoutaFija) * (Imp.Excedente / 100)) + vIspt51x2
                If Periodo.IsMesInicio Then
                    .Item("IMP1").Total = vIsptAnual
                Else
                    ' Later payrolls of the month get only the difference from the tax accumulated
                    ' so far. The credit below works the same way.
                    .Item("IMP1").Total = vIsptAnual - mANUALES.Item("IMP1").AcumuladoMensual
                End If
                vIspt115x2 = SubEm.CuotaFija
                If Periodo.IsMesInicio Then
                    .Item("CRED").Total = vIspt115x2
                Else
                    .Item("CRED").Total = vIspt115x2 - mANUALES.Item("CRED").AcumuladoMensual
                End If
                ' When tax minus credit is positive, the net goes to 51. Example: IMP1 400 and
                ' CRED 150 give 51 = 250.
                vLimiteInferior = .Item("IMP1").Total - .Item("CRED").Total
                If vLimiteInferior > 0 Then
                    .Item("51").Total = vLimiteInferior
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                    ' When the credit equals or exceeds the tax, 51 is zero and CRED is reduced to
                    ' IMP1, so in this branch the stored credit is no larger than the tax.
                    ' Example: IMP1 400 and CRED 450 give CRED = 400.
                    .Item("CRED").Total = .Item("IMP1").Total
                End If
                '-------------------------------------------------------------


            End If

        End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' REGLAMENTO, ART. 142 ---------------------
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function d_51x_REGLAMENTO_142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        Dim SueDia As Double, PGRFiniAguin As Double, PGRFiniPV As Double, Dias As Double
        Dim vt As Double, SueAguinaldo As Double, IngGraSueDiaAguin As Double
        Dim vt1 As Double, SuePV As Double, IngGraSueDiaPV As Double
        Dim vRegl142Aguinaldo As Double, vRegl142PV As Double
        '**********************************************************
        With mCONCEPTOS
            Dim CALCULO_ISR As New CLS_IMPUESTOS, CALC_ISPT_AGUIN As New CLS_IMPUESTOS
            Dim CALC_ISPT_PV As New CLS_IMPUESTOS
            Dim MesTra As Integer, Periodo As CLS_PERIODO = mPERIODO
            ' The monthly salary is the daily wage times the number of days in the month where the
            ' period starts. Its tax from CalculoReglamento113_ is the baseline that each bonus's
            ' extra tax is measured against.
            MesTra = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SueDia = mTRABAJADOR.SueldoDiario * MesTra
            CALCULO_ISR.CalculoReglamento113_(SueDia)
            ' Only concepts whose Reglamento field equals 86 get this treatment; for others the
            ' adjustment is zero.
            If .Item("30").Reglamento = 86 Then
                PGRFiniAguin = .Item("30").Total - .Item("EX30").Total
                ' The taxable part is spread into a monthly share and taxed together with the
                ' salary. The extra tax divided by the share gives a rate, which is applied to the
                ' whole taxable part. Example: a taxable bonus of 3,650 gives a share of 3,650 /
                ' 365 × 30.4 = 304. If salary plus share pays 30.40 more tax, the rate is 0.1 and
                ' the result is 365.
                SueAguinaldo = PGRFiniAguin / 365 * 30.4
                IngGraSueDiaAguin = SueDia + SueAguinaldo
                CALC_ISPT_AGUIN.CalculoReglamento113_(IngGraSueDiaAguin)
                vt = CALC_ISPT_AGUIN.ISPT - CALCULO_ISR.ISPT
                If SueAguinaldo <> 0 Then
                    Dias = vt / SueAguinaldo
                    vRegl142Aguinaldo = PGRFiniAguin * Dias
                Else
                    vRegl142Aguinaldo = 0
                End If
            Else
                vRegl142Aguinaldo = 0
            End If
            ' Code 21 is handled the same way, using EX21 as its exempt part.
            If .Item("21").Reglamento = 86 Then
                PGRFiniPV = .Item("21").Total - .Item("EX21").Total
                SuePV = PGRFiniPV / 365 * 30.4
                IngGraSueDiaPV = SueDia + SuePV
                CALC_ISPT_PV.CalculoReglamento113_(IngGraSueDiaPV)
                vt1 = CALC_ISPT_PV.ISPT - CALCULO_ISR.ISPT
                If SuePV <> 0 Then
                    Dias = vt1 / SuePV
                    vRegl142PV = PGRFiniPV * Dias
                Else
                    vRegl142PV = 0
                End If
            Else
                vRegl142PV = 0
            End If
            ' 51B receives the sum of both adjustments. A captured 51B overrides it with the first
            ' non-zero Cap, or with zero.
            .Item("51B").Total = vRegl142Aguinaldo + vRegl142PV
            If .Item("51B").Capturado Then
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("51B").Cap2 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap2
                    Else
                        If .Item("51B").Cap3 <> 0 Then
                            .Item("51B").Total = .Item("51B").Cap3
                        Else
                            .Item("51B").Total = 0
                        End If
                    End If
                End If
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.d_51x_REGLAMENTO_142_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Taxes PGR3 at the effective rate of the monthly salary. A captured 51C takes the first
    ''' non-zero Cap, or zero. Otherwise the rate is the tax on daily wage × days in the period's
    ''' starting month, divided by that salary.
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        Dim SueDia As Double, vTasaISPT As Double, PGRAguinP As Double
        Dim IngGraSueDiaAguin As Double, MesTra As Integer
        vTasaISPT = 0
        With mCONCEPTOS
            Dim CALCULO_ISR As New CLS_IMPUESTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            If .Item("51C").Capturado Then
                If .Item("51C").Cap1 <> 0 Then
                    .Item("51C").Total = .Item("51C").Cap1
                Else
                    If .Item("51C").Cap2 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap2
                    Else
                        If .Item("51C").Cap3 <> 0 Then
                            .Item("51C").Total = .Item("51C").Cap3
                        Else
                            .Item("51C").Total = 0
                        End If
                    End If
                End If
            Else
                MesTra = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueDia = mTRABAJADOR.SueldoDiario * MesTra
                ' A zero or negative monthly salary leaves 51C unchanged, which also keeps the
                ' division below from being by zero.
                If SueDia > 0 Then
                    CALCULO_ISR.CalculoReglamento113_(SueDia)
                    vTasaISPT = CALCULO_ISR.ISPT / SueDia
                    PGRAguinP = .Item("PGR3").Total
                    ' Example: a salary of 9,000 taxed at 900 gives a rate of 0.1, so a PGR3 of
                    ' 2,000 yields 200. A negative result is floored at zero.
                    IngGraSueDiaAguin = PGRAguinP * vTasaISPT
                    If IngGraSueDiaAguin < 0 Then IngGraSueDiaAguin = 0
                    .Item("51C").Total = IngGraSueDiaAguin
                End If
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund return deduction. Only when it is captured does Cap1 set it, or it becomes
    ''' zero. Cap2 and Cap3 are not read, and without a capture the existing Total stays.
    ''' </summary>
    Public Overrides Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

        With mCONCEPTOS
            If .Item("54B").Capturado Then
                If .Item("54B").Cap1 <> 0 Then
                    .Item("54B").Total = .Item("54B").Cap1
                Else
                    .Item("54B").Total = 0
                End If
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DESCUENTO POR PAGOS SINDICALES(CUOTA SINDICAL)
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        With mCONCEPTOS

            ' Union dues follow the same rule: a capture sets Cap1 or zero, and otherwise the
            ' Total is left as found.
            If .Item("58").Capturado Then
                If .Item("58").Cap1 <> 0 Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    .Item("58").Total = 0
                End If
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, this deduction takes the first non-zero of Cap1, Cap2 and Cap3, or zero.
    ''' Without a capture the Total is left untouched.
    ''' </summary>
    Public Overrides Function d_60_CUOTA_POR_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        With mCONCEPTOS
            Dim vFecha As Date
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If .Item("60").Capturado Then
                If .Item("60").Cap1 <> 0 Then
                    .Item("60").Total = .Item("60").Cap1
                Else
                    If .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    Else
                        If .Item("60").Cap3 <> 0 Then
                            .Item("60").Total = .Item("60").Cap3
                        Else
                            .Item("60").Total = 0
                        End If
                    End If
                End If
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("d_60_CUOTA_POR_DEFUNCION_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Otras deducciones"
    '65C DIAS PAGADOS EXENTOS
    Public Overrides Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        With mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            ' There is no Capturado test here. The total is always the first non-zero Cap field,
            ' or zero when all three are zero, so any earlier Total is overwritten.
            If .Item("65C").Cap1 <> 0 Then
                .Item("65C").Total = .Item("65C").Cap1
            Else
                If .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                Else
                    If .Item("65C").Cap3 <> 0 Then
                        .Item("65C").Total = .Item("65C").Cap3
                    Else
                        If .Item("65C").Cap1 = 0 Then
                            .Item("65C").Total = 0
                        Else

                            'FORMULA
                            .Item("65C").Total = 0
                            '---------------------------
                        End If
                    End If
                End If
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
#End Region
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        ' Savings fund return. Cap1 is used whenever it is non-zero, or when 71 is captured with
        ' no Cap2 or Cap3. Cap2 and Cap3 are reached otherwise.
        Try

        Dim vEx54 As CLS_CONCEPTO
        Dim vAcum71 As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim MESES As CLS_COLLECTION_CONCEPTOS = mACUMULADOS
        '************************************************************************************
        With CONCEPTOS
            If .Item("71").Cap1 <> 0 Or (.Item("71").Capturado And .Item("71").Cap2 = 0 And .Item("71").Cap3 = 0) Then
                .Item("71").Total = .Item("71").Cap1
            Else
                If .Item("71").Cap2 <> 0 Then
                    .Item("71").Total = .Item("71").Cap2
                Else
                    If .Item("71").Cap3 <> 0 Then
                        .Item("71").Total = .Item("71").Cap3
                    Else
                        ' With no Cap set and no capture, the return is computed from the annual
                        ' accumulators passed in as mACUMULADOS.
                        vEx54 = MESES.Item("54")
                        vAcum71 = MESES.Item("71")
                        .Item("71").Total = 0
                        ' The return is twice the year's accumulated 54, less what 71 has already
                        ' returned, plus twice the current 54. Example: 1,000 accumulated, 500
                        ' returned and 200 this payroll give 2,000 − 500 + 400 = 1,900.
                        .Item("71").Total = vEx54.AcumuladoAnual * 2 - vAcum71.AcumuladoAnual
                        .Item("71").Total += .Item("54").Total * 2
                        ' The same amount is written as the EX44 total, but only in this computed
                        ' branch.
                        mCONCEPTOS.Item("EX44").Total = .Item("71").Total
                    End If
                End If
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#Region "CAPTURA DIAS"
    ''' <summary>
    ''' C-DVAC DIAS VACACIONES
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        Dim Dias As Integer = 0, vBono As Double
        Dim Periodo As CLS_PERIODO = mPERIODO
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        With CONCEPTOS
            ' Vacation days are set only from a capture, using the first non-zero Cap or zero.
            ' Otherwise DVAC keeps its Total, which c_DVIG_DIAS_TRABAJADOR_ subtracts next.
            If .Item("DVAC").Capturado Then
                If .Item("DVAC").Cap1 <> 0 Then
                    .Item("DVAC").Total = .Item("DVAC").Cap1
                Else
                    If .Item("DVAC").Cap2 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap2
                    Else
                        If .Item("DVAC").Cap3 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap3
                        Else
                            .Item("DVAC").Total = 0
                        End If
                    End If
                End If
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Days worked in the period. A non-zero Cap1 counts as a capture even when the flag is off.
    ''' </summary>
    Public Overrides Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        Dim Dias As Integer = 0
        Dim Periodo As CLS_PERIODO = mPERIODO
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        With CONCEPTOS
            If .Item("DVIG").Capturado Or .Item("DVIG").Cap1 <> 0 Then
                If .Item("DVIG").Cap1 <> 0 Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If .Item("DVIG").Cap2 <> 0 Then
                        .Item("DVIG").Total = .Item("DVIG").Cap2
                    Else
                        If .Item("DVIG").Cap3 <> 0 Then
                            .Item("DVIG").Total = .Item("DVIG").Cap3
                        Else
                            If .Item("DVIG").Cap1 = 0 Then
                                .Item("DVIG").Total = 0
                            Else
                                .Item("DVIG").Total = 0
                            End If
                        End If
                    End If
                End If
            Else
                ' Worked days exclude vacation days, so c_DVAC_DIAS_VACACIONES_ must run first.
                .Item("DVIG").Total = Trabajador.DiasTrabajados - .Item("DVAC").Total
                ' This applies to a worker with no perceptions in the previous period whose last
                ' movement is A or R and falls inside that previous period. Such a worker is also
                ' paid the days from that movement to the start of this period. Example: a
                ' movement on the 10th and a period starting on the 16th add 6 days.
                If Trabajador.PercPeriodoAnt = 0 And (Trabajador.UltimoMovimiento = "A" Or Trabajador.UltimoMovimiento = "R") Then
                    If Trabajador.FechaUltimoMov >= Trabajador.FechaInicialPeriodoAnt And
                        Trabajador.FechaUltimoMov <= Trabajador.FechaFinalPeriodoAnt Then
                        ' DateDiff with the DayOfYear interval counts calendar days, the same as
                        ' Day.
                        .Item("DVIG").Total += DateDiff(DateInterval.DayOfYear, Trabajador.FechaUltimoMov, Periodo.FechaInicial)
                    End If
                End If
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Absence days use the same capture rule as DVIG. Otherwise they are taken from the worker's
    ''' DiasAusentismo.
    ''' </summary>
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        Dim DiasVacANT As Integer = 0
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        With CONCEPTOS
            If .Item("DAUS").Capturado Or .Item("DAUS").Cap1 <> 0 Then
                If .Item("DAUS").Cap1 <> 0 Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1
                Else
                    If .Item("DAUS").Cap2 <> 0 Then
                        .Item("DAUS").Total = .Item("DAUS").Cap2
                    Else
                        If .Item("DAUS").Cap3 <> 0 Then
                            .Item("DAUS").Total = .Item("DAUS").Cap3
                        Else
                            If .Item("DAUS").Cap1 = 0 Then
                                .Item("DAUS").Total = 0
                            Else

                                .Item("DAUS").Total = 0
                            End If
                        End If
                    End If
                End If
            Else
                .Item("DAUS").Total = Trabajador.DiasAusentismo
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest days use the same capture rule. Otherwise they are taken from the worker's
    ''' DiasDescanso.
    ''' </summary>
    Public Overrides Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        With mCONCEPTOS
            If .Item("DDESC").Capturado Or .Item("DDESC").Cap1 <> 0 Then
                If .Item("DDESC").Cap1 <> 0 Then
                    .Item("DDESC").Total = .Item("DDESC").Cap1
                Else
                    If .Item("DDESC").Cap2 <> 0 Then
                        .Item("DDESC").Total = .Item("DDESC").Cap2
                    Else
                        If .Item("DDESC").Cap3 <> 0 Then
                            .Item("DDESC").Total = .Item("DDESC").Cap3
                        Else
                            If .Item("DDESC").Cap1 = 0 Then
                                .Item("DDESC").Total = 0
                            Else

                                'FORMULA
                                .Item("DDESC").Total = 0
                                '---------------------------
                            End If
                        End If
                    End If
                End If
            Else
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End If
        End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shares one exemption ceiling among codes 32, 32A and 33, in that order, so it must run after
    ''' all three totals are set. Each code receives its Exento and its EX total, and its Gravado is
    ''' set to total minus exempt.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        ' Math.Round with no mode rounds halves to even, so 2.5 years becomes 2 and 3.5 becomes 4.
        Dim Dias As Integer = Round(mTRABAJADOR.Antiguedad, 0)
        ' The ceiling is the SalarioMinimoDf parameter, not GetSalarioMinimo_, times 90 per
        ' rounded year. Example: 100 × 90 × 2 = 18,000.
        Dim TOPE As Double = gPARAMS02.SalarioMinimoDf * 90 * Dias
        Dim vIngExen As Double, vA32 As Double, vA32A As Double, vA33 As Double
        Dim vEX32 As Double, vEX32A As Double, vEX33 As Double
        vIngExen = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
        vA32 = mCONCEPTOS.Item("32").Total
        vA32A = mCONCEPTOS.Item("32A").Total
        vA33 = mCONCEPTOS.Item("33").Total
        '*******************************************************************
        vEX32 = 0
        vEX32A = 0
        vEX33 = 0
        ' A zero or negative sum leaves all three exempt amounts at zero, so each total stays
        ' wholly taxable.
        If vIngExen > 0 Then
            If vIngExen <= TOPE Then
                vEX32 = vA32
                vEX32A = vA32A
                vEX33 = vA33
            Else
                ' When the sum exceeds the ceiling, the ceiling is filled in order. Example: a
                ' ceiling of 18,000 with 10,000, 6,000 and 5,000 gives exempt amounts of 10,000,
                ' 6,000 and 2,000, leaving 3,000 of code 33 taxable.
                If vA32 >= TOPE Then
                    vEX32 = TOPE
                Else
                    vEX32 = vA32
                    If vA32A >= (TOPE - vEX32) Then
                        vEX32A = TOPE - vEX32
                    Else
                        vEX32A = vA32A
                        If vA33 >= (TOPE - vEX32 - vEX32A) Then
                            vEX33 = TOPE - vEX32 - vEX32A
                        Else
                            vEX33 = vA33
                        End If
                    End If
                End If
            End If
        Else
            vEX32 = 0
            vEX32A = 0
            vEX33 = 0
        End If
        mCONCEPTOS.Item("EX32").Total = vEX32
        mCONCEPTOS.Item("EX32A").Total = vEX32A
        mCONCEPTOS.Item("EX33").Total = vEX33
        mCONCEPTOS.Item("32").Exento = vEX32
        mCONCEPTOS.Item("32A").Exento = vEX32A
        mCONCEPTOS.Item("33").Exento = vEX33
        mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
        mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the FINI net to PERC minus DEDU only for workers paid in cash, compared
    ''' case-insensitively. For other payment types FINI is left untouched.
    ''' </summary>
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
            CONCEPTOS = mCONCEPTOS
            CONCEPTOS.Item("FINI").Total = CONCEPTOS.Item("PERC").Total - CONCEPTOS.Item("DEDU").Total
        End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Makes the same net calculation for workers paid by card or cheque.
    ''' </summary>
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CONCEPTOS = mCONCEPTOS
                CONCEPTOS.Item("FINI").Total = CONCEPTOS.Item("PERC").Total - CONCEPTOS.Item("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Manejo de fechas"
    ''' <summary>
    ''' FUNCION PARA ENCONTRAR EL ULTIMO ANIVERSARIO DE UNA ALTA
    ''' </summary>
    ''' <param name="FechaIngreso"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaAniversario As Date, Mes As Integer, Dia As Integer, vResta As String
        Dim DiasDesdeAniversario As Integer
        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day
        ' A February 29 hire date has no anniversary in a non-leap year, so February 28 is used
        ' instead.
        If (Mes = 2 And Dia = 29) AndAlso (Not Date.IsLeapYear(Date.Now.Year)) Then
            vResta = CType(Dia - 1, String) & "/" & Mes & "/" & Date.Now.Year.ToString
        Else
            vResta = CType(Dia, String) & "/" & Mes & "/" & Date.Now.Year.ToString
        End If
        ' Convert.ToDateTime parses the day/month/year string with the current culture's date
        ' order.
        FechaAniversario = Convert.ToDateTime(vResta)
        DiasDesdeAniversario = DateDiff(DateInterval.Day, FechaAniversario, Date.Now)
        ' Only an anniversary strictly before today is returned; on the anniversary day itself
        ' DateDiff is zero, so the previous year's date is used. Example: hired March 15 and today
        ' June 1 give March 15 of this year; today March 10 gives March 15 of last year.
        If DiasDesdeAniversario > 0 Then
            Return FechaAniversario
        ElseIf (Mes = 2 And Dia = 29) AndAlso (Not Date.IsLeapYear(Date.Now.Year - 1)) Then
            vResta = CType(Dia - 1, String) & "/" & Mes & "/" & (Date.Now.Year - 1)
        Else
            vResta = Dia & "/" & Mes & "/" & (Date.Now.Year - 1)
        End If
        FechaAniversario = Convert.ToDateTime(vResta)
        Return FechaAniversario
    End Function
#End Region
#Region "PARA FINIQUITOS"
    ''' <summary>
    ''' CALCULO BASE PARA FINIQUITOS
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

        ' Runs every concept of a settlement in a fixed order over one concept collection: day
        ' counts, perceptions, exemptions, perception totals, taxes and deductions, then final
        ' totals. Later steps read the totals and accumulators written by earlier ones, so moving
        ' a call changes the results.
        With Me
            ' DVAC comes first because c_DVIG_DIAS_TRABAJADOR_ subtracts it. The day totals are
            ' read later by p_45_VALES_DESPENSA_ and d_51_ISPT_.
            .c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The perceptions in this file add to PGR1, PGR2 and EXEN with +=, so calling one of
            ' them twice counts it twice.
            .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            .p_22_COMPENSACION_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_23_COMPENSACION_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_27_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_30_AGUINALDO_ reads its yearly exemption already used from mANUALES, as d_51_ISPT_
            ' later reads the month's accumulators.
            .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            .p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            .p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            .p_34_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The exemptions for 32, 32A and 33 can be split only once all three have been
            ' computed just above.
            .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_42A_FONDO_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_43_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '****************************************************************
            'APLICA CONCEPTOS, COMISIONES, SALDOS, CREDITOS, TIEMPO EXTRAS, BONOS
            'AUTOMATICOS Y MANUALES GESTIONADO DESDE RRHH
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            '*****************************************
            .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' d_51_ISPT_ reads PGR1 after all the perceptions and totals above have run.
            ' d_51x_REGLAMENTO_142_ then reads the totals and exempt parts of 30 and 21, and
            ' d_51xx_REGLAMENTO_79_ reads PGR3.
            .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            .d_51x_REGLAMENTO_142_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            .d_54A_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            .d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            .d_59_ALIMENTACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_60_CUOTA_POR_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            .d_60A_MULTA_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_61_PAGO_CON_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            .d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            .d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_66D_BAZAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' d_71_DEVOLUCION_FONDO_AHORRO_ receives mANUALES as its accumulators and adds twice
            ' the current 54, so it runs after d_54_FONDO_AHORRO_.
            .d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' c_PERC_PERCEPCIONES_ is called a second time here, after the deductions have run and
            ' ahead of c_DEDU_DEDUCCIONES_.
            .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
