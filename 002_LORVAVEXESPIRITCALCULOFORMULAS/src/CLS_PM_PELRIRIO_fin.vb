' Calculates the settlement for a leaving worker as a fixed sequence of concept routines, driven
' by ProcesarCalculoFiniquito. The sequence runs day counts first, then earnings, exemption and
' taxable totals, deductions, provisions and final totals. Every routine reads and writes the same
' CLS_COLLECTION_CONCEPTOS passed in, so later steps depend on values earlier ones left behind,
' such as DVIG, DVAC, EX10, EX44 and concept 42. Thresholds and records come from shared globals:
' gPARAMS02 for wage bases and factors, and gdtFALTAS, gdtINCAPACIDADES and gdtVACACIONESSALDOS
' for per-worker rows. The annual collection (mANUALES) supplies year, month or bimester
' accumulations that limit exemptions and top-up deductions. Several routines replace or sit
' beside same-named base-class routines with settlement-specific rules.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES


''' <summary>
''' Settlement calculation for a leaving employee, built on CLS_PM_PELRIRIO. Each method writes into the
''' concept collection by key. For amounts it sets Total, Exento and Gravado, keeping Gravado =
''' Total - Exento. Concepts prefixed EX hold the exempt part, and PGR1 accumulates the taxable
''' part. Every method traps its own exceptions, shows them in a message box and returns Nothing, so
''' a failure leaves that concept as far as it got and the next step still runs.
''' </summary>
Public Class CLS_PM_PELRIRIO_fin
    Inherits CLS_PM_PELRIRIO
    '*************************************
    Private OPERACION As String

    ''' <summary>
    ''' Computes double overtime (10), triple overtime (11) and the two Sunday-pay concepts (17 and
    ''' 18). All four share one exemption cap. Each exempt part is stored in the matching EX
    ''' concept. For workers above the minimum wage, only the non-exempt part is added to PGR1. The
    ''' order 10, then 17, then 18 matters, because each later concept only gets the cap that the
    ''' earlier EX totals left unused.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '***************************
            'HORAS EXTRAS
            '29/08/2006
            Dim tipo As Integer
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim uma As Double
            Dim exento As Double
            'VALIDAR LAS HORAS EXTRAS
            mConcepto("10").Total = 0
            ' Concepts 10, 11 and EX10 are cleared before anything is computed, so a rerun starts
            ' from zero. Concepts 17, 18, EX17 and EX18 are not cleared here. When their own
            ' capture rules below assign nothing, they keep whatever value they came in with.
            mConcepto("11").Total = 0
            mConcepto("EX10").Total = 0
            ' tipo is 1 when concept 10 Cap1 is below 9 and 2 otherwise, and it doubles the
            ' exemption cap for 10, 17 and 18 alike. It is read even when concept 10 is not
            ' captured. Example: 10 captured hours turn a 5-day cap into a 10-day cap.
            tipo = IIf(mConcepto("10").Cap1 < 9, 1, 2)
            '*************
            'PERCEPCIONES
            '*************
            'HORAS EXTRAS DOBLES
            If mConcepto("10").Capturado Then
                ' Cap1 is hours, paid at SueldoDiario/8 and doubled. Example: wage 400 and 6 hours
                ' give 400/8*2*6 = 600. Cap2 is a direct amount. When both fields are nonzero, or
                ' both are zero, neither rule applies and Total stays at the zero set above.
                If mConcepto("10").Cap1 <> 0 And mConcepto("10").Cap2 = 0 Then
                    mConcepto("10").Total = Trabajador.SueldoDiario / 8 * 2 * mConcepto("10").Cap1
                End If
                If mConcepto("10").Cap1 = 0 And mConcepto("10").Cap2 <> 0 Then
                    mConcepto("10").Total = mConcepto("10").Cap2
                End If
                ' The daily base is the UMA when the concept's Exento_UMA flag is set and the
                ' minimum wage otherwise. The cap is five base days per tipo, so a base of 100
                ' with tipo 1 allows 500.
                uma = CDbl(IIf(mConcepto("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                exento = uma * 5 * tipo
                ' A worker whose daily wage is at most the minimum wage has the whole amount
                ' exempt, and nothing is added to PGR1.
                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mConcepto("EX10").Total = mConcepto("10").Total
                    mConcepto("10").Exento = mConcepto("10").Total
                    mConcepto("10").Gravado = mConcepto("10").Total - mConcepto("10").Exento
                Else
                    ' Otherwise half the amount is exempt, up to the cap. Example with cap 500: a
                    ' total of 600 gives 300 exempt and 300 to PGR1. A total of 1200 has a half of
                    ' 600, which exceeds the cap, so 500 is exempt and 700 goes to PGR1.
                    If mConcepto("10").Total / 2 <= exento Then
                        mConcepto("EX10").Total = mConcepto("10").Total / 2
                        mConcepto("PGR1").Total += mConcepto("10").Total / 2
                        mConcepto("10").Exento = mConcepto("10").Total / 2
                        mConcepto("10").Gravado = mConcepto("10").Total - mConcepto("10").Exento
                    Else
                        mConcepto("EX10").Total = exento
                        mConcepto("PGR1").Total += (mConcepto("10").Total - exento)
                        mConcepto("10").Exento = exento
                        mConcepto("10").Gravado = mConcepto("10").Total - mConcepto("10").Exento
                    End If
                End If
            End If
            'HORAS EXTRAS TRIPLES
            If mConcepto("11").Capturado Then
                ' Triple hours are paid at SueldoDiario/8 times 3 per Cap1 hour and are fully
                ' taxable, so the whole amount goes to PGR1. Cap2 is not read for this concept.
                mConcepto("11").Total = CDbl(Trabajador.SueldoDiario) / 8 * 3 * CDbl(mConcepto("11").Cap1)
                mConcepto("PGR1").Total += mConcepto("11").Total
                mConcepto("11").Exento = 0
                mConcepto("11").Gravado = mConcepto("11").Total - mConcepto("11").Exento
            End If
            'PAGO DOMINCAL
            If mConcepto("17").Capturado Then
                ' Concept 17 pays two daily wages per Cap1 day or takes Cap2 as an amount,
                ' following the same either/or rule as concept 10.
                If mConcepto("17").Cap1 <> 0 And mConcepto("17").Cap2 = 0 Then
                    mConcepto("17").Total = Trabajador.SueldoDiario * 2 * mConcepto("17").Cap1
                End If
                If mConcepto("17").Cap1 = 0 And mConcepto("17").Cap2 <> 0 Then
                    mConcepto("17").Total = mConcepto("17").Cap2
                End If
                ' The cap is recomputed with concept 17's own Exento_UMA flag, so it can use a
                ' different base than concept 10. tipo still comes from concept 10's hours.
                uma = CDbl(IIf(mConcepto("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                exento = uma * 5 * tipo
                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mConcepto("EX17").Total = mConcepto("17").Total
                    mConcepto("17").Exento = mConcepto("17").Total
                    mConcepto("17").Gravado = mConcepto("17").Total - mConcepto("17").Exento
                Else
                    ' Half of concept 17 plus what EX10 already used must fit in the cap. Example:
                    ' cap 500, EX10 300 and a 17 total of 600 give 300 + 300 > 500. Only the
                    ' remaining 200 is then exempt, and 400 goes to PGR1.
                    If mConcepto("17").Total / 2 + mConcepto("EX10").Total <= exento Then
                        mConcepto("EX17").Total = mConcepto("17").Total / 2
                        mConcepto("PGR1").Total += mConcepto("17").Total / 2
                        mConcepto("17").Exento = mConcepto("17").Total / 2
                        mConcepto("17").Gravado = mConcepto("17").Total - mConcepto("17").Exento
                    Else
                        mConcepto("EX17").Total = exento - mConcepto("EX10").Total
                        mConcepto("PGR1").Total += (mConcepto("17").Total - mConcepto("EX17").Total)
                        mConcepto("17").Exento = exento - mConcepto("EX10").Total
                        mConcepto("17").Gravado = mConcepto("17").Total - mConcepto("17").Exento
                    End If
                End If
            End If
            'PAGO DOMINICAL DESCANSO TRABAJADO
            If mConcepto("18").Capturado Then
                If mConcepto("18").Cap1 <> 0 And mConcepto("18").Cap2 = 0 Then
                    mConcepto("18").Total = Trabajador.SueldoDiario * 2 * mConcepto("18").Cap1
                End If
                If mConcepto("18").Cap1 = 0 And mConcepto("18").Cap2 <> 0 Then
                    mConcepto("18").Total = mConcepto("18").Cap2
                End If
                uma = CDbl(IIf(mConcepto("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                exento = uma * 5 * tipo
                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mConcepto("EX18").Total = mConcepto("18").Total
                    mConcepto("18").Exento = mConcepto("18").Total
                    mConcepto("18").Gravado = mConcepto("18").Total - mConcepto("18").Exento
                Else

                    ' Concept 18 gets only what is left of the cap after EX10 and EX17. The
                    ' remainder can come out negative when those two already used the whole cap,
                    ' which is why EX18 is clamped to zero afterwards.
                    If mConcepto("18").Total / 2 + mConcepto("EX10").Total + mConcepto("EX17").Total <= exento Then
                        mConcepto("EX18").Total = mConcepto("18").Total / 2
                        mConcepto("PGR1").Total += mConcepto("18").Total / 2
                        mConcepto("18").Exento = mConcepto("18").Total / 2
                        mConcepto("18").Gravado = mConcepto("18").Total - mConcepto("18").Exento
                    Else
                        mConcepto("EX18").Total = exento - mConcepto("EX10").Total - mConcepto("EX17").Total
                        mConcepto("PGR1").Total += (mConcepto("18").Total - mConcepto("EX18").Total)
                        mConcepto("18").Exento = exento - mConcepto("EX10").Total - mConcepto("EX17").Total
                        mConcepto("18").Gravado = mConcepto("18").Total - mConcepto("18").Exento
                    End If
                    If mConcepto("EX18").Total <= 0 Then mConcepto("EX18").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium (19). The concept is processed when either capture field is nonzero or
    ''' Capturado is set. Cap2 takes precedence over Cap1, and either one is used as a count of
    ''' Sundays, multiplied by SueldoDiario and the PrimaDominical factor. The exclusion rules apply
    ''' only on the Cap1 path.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            '29/08/2006
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uma As Double

            'TRABAJA EL DOMINGO
            If mConcepto("19").Cap1 <> 0 Or mConcepto("19").Cap2 <> 0 Or mConcepto("19").Capturado = True Then
                ' When only the Capturado flag is set and both capture fields are zero, neither
                ' branch runs and the concept keeps its incoming values.
                If mConcepto("19").Cap2 <> 0 Then
                    mConcepto("19").Total = mConcepto("19").Cap2 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    uma = CDbl(IIf(mConcepto("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' Exemption is one daily base per Sunday, and anything above it goes to PGR1.
                    ' Example: 2 Sundays at wage 400 with factor 0.25 give 200. With a base of 100
                    ' the limit is 200, so the whole 200 is exempt.
                    If mConcepto("19").Total > uma * mConcepto("19").Cap2 Then
                        mConcepto("EX19").Total = uma * mConcepto("19").Cap2
                        mConcepto("PGR1").Total += (mConcepto("19").Total - uma * mConcepto("19").Cap2)
                        mConcepto("19").Exento = uma * mConcepto("19").Cap2
                        mConcepto("19").Gravado = mConcepto("19").Total - mConcepto("19").Exento
                    Else
                        mConcepto("EX19").Total = mConcepto("19").Total
                        mConcepto("19").Exento = mConcepto("19").Total
                        mConcepto("19").Gravado = mConcepto("19").Total - mConcepto("19").Exento
                    End If
                ElseIf mConcepto("19").Cap1 <> 0 Then
                    'MODIFICADO 16/01/2012
                    'AQUI JAALA TODAS LAS VALIDACIONES
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, Trabajador.TipoTrabajador.Trim) <> 0 Then
                        mConcepto("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, Trabajador.ClaveDepartamento.Trim) <> 0 Then
                        mConcepto("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, Trabajador.ClavePuesto.Trim) <> 0 Then
                        mConcepto("19").Capturado = False
                        Exit Function
                    End If
                    'VALIDAR QUE NO TENGA DOMINGO COMO DESCANSO
                    If Trabajador.Descanso1.Trim = "DOMINGO" Or Trabajador.Descanso2.Trim = "DOMINGO" Then
                        mConcepto("19").Capturado = False
                        Exit Function
                    End If
                    ' Same calculation and exemption as the Cap2 path, with Cap1 as the Sunday
                    ' count.
                    mConcepto("19").Total = mConcepto("19").Cap1 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    uma = CDbl(IIf(mConcepto("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    If mConcepto("19").Total > uma * mConcepto("19").Cap1 Then
                        mConcepto("EX19").Total = uma * mConcepto("19").Cap1
                        mConcepto("PGR1").Total += (mConcepto("19").Total - uma * mConcepto("19").Cap1)
                        mConcepto("19").Exento = uma * mConcepto("19").Cap1
                        mConcepto("19").Gravado = mConcepto("19").Total - mConcepto("19").Exento
                    Else
                        mConcepto("EX19").Total = mConcepto("19").Total
                        mConcepto("19").Exento = mConcepto("19").Total
                        mConcepto("19").Gravado = mConcepto("19").Total - mConcepto("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Proportional vacations (20A). The days found here also feed DVAC and, when it is free,
    ''' concept 21's Cap1. This lets the later prima vacacional step and day-based concepts such as
    ''' 45A reuse the same day count.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Factor As Double
            Dim dela As Integer
            Dim a As Double
            Dim DiasProporcionales As Double
            Dim PV As Double

            'prima vacacional
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Captured: Cap1 is days paid at SueldoDiario, and when Cap1 is zero, Cap2 is taken as
            ' the amount. The result is fully taxable.
            If mCONCEPTOS("20A").Capturado = True Then

                If mCONCEPTOS("20A").Cap1 <> 0 Then
                    mCONCEPTOS("20A").Total = mCONCEPTOS("20A").Cap1 * CDbl(Trabajador.SueldoDiario)
                Else
                    mCONCEPTOS("20A").Total = mCONCEPTOS("20A").Cap2
                End If
                mCONCEPTOS("20A").Exento = 0
                mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
            Else
                ' For every finiquito key other than F09, proportional days run from the last
                ' anniversary of FechaIngreso to FechaBaja, counting both ends.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    DiasProporcionales = 0
                    Dim fuaniv As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' When the computed anniversary lies after FechaBaja, the start is moved back
                    ' one year.
                    If mFINIQUITO.FechaBaja < fuaniv Then
                        fuaniv = DateAdd(DateInterval.Year, -1, fuaniv)
                    End If
                    dela = DateDiff(DateInterval.Day, fuaniv, mFINIQUITO.FechaBaja) + 1
                    ' Vacation days accrue at PrestacionVacaciones/365 per day. Example: 12 days a
                    ' year over 146 days gives 12/365*146 = 4.8 days, and at wage 400 the amount
                    ' is 1920. Cap1 keeps the day figure for the steps that follow.
                    Factor = CDbl(Trabajador.PrestacionVacaciones) / 365
                    a = DiasProporcionales
                    a += Factor * dela
                    Dim import1 As Double = a * Trabajador.SueldoDiario
                    PV = (import1 + mCONCEPTOS("20A").Total) * (Trabajador.PrestacionPrimaVacacional / 100)
                    mCONCEPTOS("20A").Cap1 = a
                    mCONCEPTOS("20A").Total = import1
                    mCONCEPTOS("20A").Exento = 0
                    mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    '03/07/2012
                    Dim diascat As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Under F09 the inclusive service days become whole years. Example: 1000 days
                    ' gives 1000/365 = 2.74, rounded to 3. A figure that rounds to 0 is raised to
                    ' 1, so the lookup always receives at least one year.
                    diascat = Math.Round(diascat / 365)
                    diascat = Convert.ToInt32(Decimal.Truncate(diascat))
                    diascat = IIf(diascat <= 0, 1, diascat)
                    DiasProporcionales = 0
                    ' The vacation days come from FactoresDiferentes for that year count, read
                    ' from VACACIONES_DIF in the first returned row. A Nothing table or a DBNull
                    ' value leaves the days at 0.
                    Dim dtVacFacto As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", diascat)
                    If Not dtVacFacto Is Nothing Then
                        Dim rowVac As DataRow = dtVacFacto.Rows(0)
                        DiasProporcionales = IIf(Not IsDBNull(rowVac("VACACIONES_DIF")), rowVac("VACACIONES_DIF"), 0)
                    End If
                    mCONCEPTOS("20A").Cap1 = DiasProporcionales
                    mCONCEPTOS("20A").Total = DiasProporcionales * Trabajador.SueldoDiario
                    mCONCEPTOS("20A").Exento = 0
                    mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
                End If
            End If
            'MODIFICADO 2014 PARA EXENTOS Y DESCANSOS
            mCONCEPTOS("DVAC").Total = mCONCEPTOS("20A").Cap1
            'validar la cantidad de dias entre aniversario
            If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                ' Concept 21 is seeded only when it is not captured and both its Cap3 and Cap1 are
                ' zero. The proportional days are then copied into Cap1 and the concept is marked
                ' captured, so the prima vacacional step runs its captured path on these days.
                ' DVAC, set just before, carries the same day count.
                If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                    mCONCEPTOS("21").Cap1 = mCONCEPTOS("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the outstanding vacation balance (20B) at SueldoDiario, as a fully taxable amount.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            'Setear variables
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Finiquito As CLS_FINIQUITO = mFINIQUITO
            Dim rows As DataRow()
            Dim Saldo As Integer = 0
            Dim Prestacion As Integer = 0
            Dim Duracion As Integer = 0
            ' With a captured balance only Cap1 is used. Prestacion and Duracion stay at 0, so
            ' Cap2 and Cap3 are written back as 0 below.
            If mConcepto("20B").Capturado = True Then
                Saldo = mConcepto("20B").Cap1
            Else
                ' Otherwise the balance is read only when PagaVac is exactly SI. The lookup uses
                ' the worker key in gdtVACACIONESSALDOS and takes the first matching row. With no
                ' row, every value stays at 0 and the concept pays nothing.
                If Finiquito.PagaVac = "SI" Then
                    rows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Finiquito.ClaveTrabajador & "'")
                    If rows.Length > 0 Then
                        Saldo = rows(0)("SALDO")
                        Prestacion = rows(0)("PRESTACION")
                        Duracion = rows(0)("DURACION")
                        mConcepto("20B").Cap1 = Saldo
                        mConcepto("20B").Cap2 = Prestacion
                        mConcepto("20B").Cap3 = Duracion
                    End If
                End If
            End If
            ' Saldo, Prestacion and Duracion are Integers, so a fractional balance is rounded on
            ' assignment before Total is computed. Example: a balance of 6 days at wage 350 pays
            ' 2100.
            mConcepto("20B").Cap1 = Saldo
            mConcepto("20B").Cap2 = Prestacion
            mConcepto("20B").Cap3 = Duracion
            mConcepto("20B").Total = Saldo * mTRABAJADOR.SueldoDiario
            mConcepto("20B").Exento = 0
            mConcepto("20B").Gravado = mConcepto("20B").Total
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the base class's captured and proportional prima vacacional routines.
    ''' Concept 21 counts as captured when its flag is set, which p_20A_VacacionesProporcion may
    ''' have done, or when Cap3 is nonzero. In that case Cap2 is first loaded with the worker's
    ''' f_pvaca value.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            'prima vacacional
            If mConcepto("21").Capturado = True Or mConcepto("21").Cap3 <> 0 Then
                'en caso de que venga lleno con el metodo de dias de aniversario.
                mConcepto("21").Cap2 = Trabajador.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(Trabajador, Periodo, mConcepto, mACUMULADOS)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, Periodo, mConcepto, mACUMULADOS)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional year-end bonus (30), then its split into exempt and taxable parts against a
    ''' yearly limit that already counts earlier exemptions recorded in EX30.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            'CALCULAR AGUINALDO EN BASE A ACTIVIDADES STAFING
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim FECHA As Date
            Dim acumulado As Integer
            Dim dias As Integer
            Dim aguinaldodiario As Double
            Dim aguinaldodiasproporcional As Double
            Dim total As Double
            Dim tabla As DataTable
            Dim rows As DataRow()
            Dim strw As String
            Dim DiasAusentismos As Integer
            Dim DiasIncapacidades As Integer
            ' Captured: the first nonzero of Cap1 and Cap2 is taken directly as the amount. Cap1
            ' is not multiplied by the wage here, unlike the other concepts in this class.
            If mConcepto("30").Capturado = True Then
                If mConcepto("30").Cap1 <> 0 Then
                    mConcepto("30").Total = mConcepto("30").Cap1
                ElseIf mConcepto("30").Cap2 <> 0 Then
                    mConcepto("30").Total = mConcepto("30").Cap2
                Else
                    mConcepto("30").Total = 0
                End If
            Else
                ' The year comes from FechaBaja. "01/01" reads the
                ' same in day-first and month-first cultures.
                FECHA = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                ' Counting starts at January 1 of FechaBaja's year, or at FechaIngreso when the
                ' worker joined later that year.
                If mFINIQUITO.FechaIngreso >= FECHA Then
                    FECHA = mFINIQUITO.FechaIngreso
                End If
                DiasAusentismos = 0
                DiasIncapacidades = 0
                tabla = Trabajador.GetAusentismos
                If Not tabla Is Nothing Then
                    ' Each absence row of type F, P, X or S between the start and FechaBaja
                    ' removes one day. DataTable.Select expects date literals between # signs in
                    ' month/day/year order, which is why this format is used.
                    strw = "(fecha_ausentismo>=#" & Format(FECHA, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    rows = tabla.Select(strw)
                    DiasAusentismos = rows.Length
                End If

                If Not gdtINCAPACIDADES Is Nothing Then
                    ' Each incapacity row for this worker key within the same range, taken from
                    ' the shared incapacity table, also removes one day.
                    strw = "(CLAVE_TRABAJADOR = '" & Trabajador.Clave & "') and (fecha>='" & Format(FECHA, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                    rows = gdtINCAPACIDADES.Select(strw)
                    DiasIncapacidades = rows.Length
                End If

                ' Days are inclusive. Example: January 1 to March 31 of a non-leap year gives 90
                ' days, and 5 absences leave 85.
                dias = DateDiff(DateInterval.Day, FECHA, mFINIQUITO.FechaBaja) + 1

                dias = dias - (DiasAusentismos + DiasIncapacidades)

                ' The bonus accrues at PrestacionAguinaldo/365 days per day. Example: 15 days a
                ' year over 85 days gives 3.49 days in Cap1, and at wage 400 a Total of about
                ' 1397.
                aguinaldodiario = CDbl(mTRABAJADOR.PrestacionAguinaldo) / 365
                acumulado = dias
                total = aguinaldodiario * acumulado * Trabajador.SueldoDiario
                mConcepto("30").Cap1 = aguinaldodiario * acumulado
                mConcepto("30").Total = total
            End If

            Dim ExentoMonto As Double
            ' The yearly exemption is 30 daily bases minus what EX30 has already accumulated this
            ' year, floored at 0. Example: base 100 gives 3000, and with 1000 already exempt, 2000
            ' remains.
            ExentoMonto = CDbl(IIf(mConcepto("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
            ExentoMonto = ExentoMonto - mANUALES("EX30").AcumuladoAnual
            ExentoMonto = IIf(ExentoMonto < 0, 0, ExentoMonto)
            ' There are three cases. A total above the remaining limit is split at the limit, a
            ' total within it is fully exempt, and no remaining limit makes it fully taxable.
            ' Unlike concepts 10 and 19, nothing is added to PGR1 here.
            If mConcepto("30").Total > ExentoMonto And ExentoMonto > 0 Then
                mConcepto("EX30").Total = ExentoMonto
                mConcepto("30").Exento = ExentoMonto
                mConcepto("30").Gravado = mConcepto("30").Total - mConcepto("30").Exento
            ElseIf mConcepto("30").Total <= ExentoMonto And ExentoMonto > 0 Then
                mConcepto("EX30").Total = mConcepto("30").Total
                mConcepto("30").Exento = mConcepto("30").Total
                mConcepto("30").Gravado = mConcepto("30").Total - mConcepto("30").Exento
            ElseIf ExentoMonto = 0 Then
                mConcepto("EX30").Total = 0
                mConcepto("30").Exento = 0
                mConcepto("30").Gravado = mConcepto("30").Total - mConcepto("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Indemnity (32). Captured values are Cap1 days at SueldoDiario or a Cap2 amount. Otherwise
    ''' the finiquito record decides, in this order: a fixed amount, then months at 30 days each,
    ''' then days. Example: 3 months at wage 400 gives 90 days and 36000. Exento and Gravado are not
    ''' set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            If mCONCEPTOS("32").Capturado = True Then
                If mCONCEPTOS("32").Cap1 <> 0 Then
                    mCONCEPTOS("32").Total = mCONCEPTOS("32").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("32").Cap2 <> 0 Then
                    mCONCEPTOS("32").Total = mCONCEPTOS("32").Cap2
                Else
                    mCONCEPTOS("32").Total = 0
                End If
            Else
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' For a fixed amount, Cap1 holds the equivalent days, the amount divided by
                    ' the daily wage. Example: 20000 at 400 gives 50 days. When none of the three
                    ' finiquito fields is set, the concept keeps its incoming values.
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Twenty-day indemnity (32A), computed from seniority when not captured. Captured Cap1 is days
    ''' at SueldoDiario, and otherwise Cap2 is taken as the amount. The whole result is left
    ''' taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'UMA 30/12/2016
            Dim uma As Double = CDbl(IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            'INDEMNIZACION ****************************************************************
            'CONCEPTO FIJO
            '22/09/2010 '02/04/2012
            Dim mFracc As Double
            If mCONCEPTOS("32A").Capturado = True Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                ' For finiquito key F03, seniority in years is AntiguedadDias/365. It is rounded
                ' up to the next whole year when the fraction is at least 0.49, and otherwise kept
                ' with its fraction. Example: 1000 days gives 2.74, which becomes 3; 900 days
                ' gives 2.47, which stays 2.47.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mFracc = mFINIQUITO.AntiguedadDias
                    mFracc = mFracc / 365
                    If mFracc - Convert.ToDouble(Decimal.Truncate(mFracc)) >= 0.49 Then
                        mFracc = Decimal.Add(Decimal.Truncate(mFracc), Decimal.One)
                    Else
                        mFracc = mFINIQUITO.AntiguedadDias / 365
                    End If
                    ' Cap1 is that year figure times Antiguedad*365, and Total pays Cap1 days at
                    ' SueldoDiario.
                    mCONCEPTOS("32A").Cap1 = mFracc * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                ' A worker with Antiguedad of 15 or more goes through the same calculation
                ' whatever the finiquito key, replacing the F03 result when both apply. Under any
                ' other key with shorter seniority, the concept keeps its incoming total.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    'LA JUNTA DE CONCILI Y ARBITRA DE COATZACOALCOS
                    mFracc = mFINIQUITO.AntiguedadDias
                    mFracc = mFracc / 365
                    If mFracc - Convert.ToDouble(Decimal.Truncate(mFracc)) >= 0.49 Then
                        mFracc = Decimal.Add(Decimal.Truncate(mFracc), Decimal.One)
                    Else
                        mFracc = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS("32A").Cap1 = mFracc * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If
            ' Exento is reset to 0 here, so the full amount starts out taxable. The driver calls
            ' c_EXENTOS_INDEMNIZACION_ after this routine.
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The retirement bonus (32B) comes only from a captured Cap1, taken as an amount. When not
    ''' captured, nothing is written, and no exempt or taxable split is set in either case.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS("32B").Capturado Then
                mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Seniority premium (33). The daily wage is capped at twice the daily base, which is the UMA
    ''' when AplicaUma is SI and the minimum wage otherwise.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            'UMA 30/12/2016
            Dim uma As Double = CDbl(IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            If mCONCEPTOS("33").Capturado = True Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Captured Cap1 is days paid at the capped wage, and otherwise a nonzero Cap2
                    ' is taken as the amount.
                    If mTRABAJADOR.SueldoDiario > (uma * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (uma * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                ' Otherwise Cap1 records the finiquito's PrimaAntiguedad days, and Total
                ' multiplies them by the capped wage and Antiguedad. Example: wage 500 with base
                ' 100 is paid at 200, so 12 days and 5 years give 200*12*5 = 12000. A wage of 180
                ' would be paid at 180. No exempt split is set here.
                If mTRABAJADOR.SueldoDiario > uma * 2 Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = uma * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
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
    ''' A captured Cap1 becomes the amount. In every case, the current Total is added to PGR1 and
    ''' marked fully taxable, whether it was captured or copied in by
    ''' p_41C_PREMIO_ASISTENCIA_CC_FIN_. Calling this twice in one calculation adds the amount to
    ''' PGR1 twice.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'NO SE USA EN EL CALCULO
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If mConcepto("40B").Capturado = True Then
                mConcepto("40B").Total = mConcepto("40B").Cap1
            End If
            mConcepto("PGR1").Total += mConcepto("40B").Total
            mConcepto("40B").Exento = 0
            mConcepto("40B").Gravado = mConcepto("40B").Total - mConcepto("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured: Cap2 is taken as the amount first, and Cap1 otherwise. The amount is also copied
    ''' into concept 53E. The Total is then added to PGR1 as fully taxable, even when it was not set
    ''' by this routine.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            'MODIFICADO 03052012
            If mConcepto("41A").Capturado = True Then
                If mConcepto("41A").Cap2 <> 0 Then
                    mConcepto("41A").Total = mConcepto("41A").Cap2
                Else
                    mConcepto("41A").Total = mConcepto("41A").Cap1
                End If
                mConcepto("53E").Total = mConcepto("41A").Total
            End If
            mConcepto("PGR1").Total += mConcepto("41A").Total
            mConcepto("41A").Exento = 0
            mConcepto("41A").Gravado = mConcepto("41A").Total - mConcepto("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 is days at SueldoDiario, and the amount is copied into concept 40B with a
    ''' fully taxable split. The 41C total is then added to PGR1 and marked fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'NO SE USA ESTA FUNCION
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

            If mConcepto("41C").Capturado = True Then
                mConcepto("41C").Total = mConcepto("41C").Cap1 * Trabajador.SueldoDiario
                mConcepto("40B").Total = mConcepto("41C").Total
                mConcepto("40B").Exento = 0
                mConcepto("40B").Gravado = mConcepto("40B").Total - mConcepto("40B").Exento
            End If
            mConcepto("PGR1").Total += mConcepto("41C").Total
            mConcepto("41C").Exento = 0
            mConcepto("41C").Gravado = mConcepto("41C").Total - mConcepto("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker side of the savings fund (44), fully exempt. Captured: the first nonzero of Cap1,
    ''' Cap2 and Cap3. Otherwise the amount is the balance 54 from the saldo collection plus this
    ''' period's concept 42 total. EX44 is assigned here, not added to, so this must run before
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds to it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("44")
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
                mConcepto.Exento = mConcepto.Total
                mCONCEPTOS("EX44").Total = mConcepto.Exento
            Else
                'SE TOMA EL SALDO FINAL DE LA TABLA DE TRABAJADORES
                If mSALDOS("54") IsNot Nothing Then
                    mConcepto.Total = mSALDOS("54").Saldo
                    mConcepto.Exento = mSALDOS("54").Saldo
                End If
                mConcepto.Total += mCONCEPTOS("42").Total
                mConcepto.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = mConcepto.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company side of the savings fund (44A), with the same rules applied to balance 54A, and
    ''' concept 42 is added here as well. EX44 is incremented, so it ends as the sum of both sides.
    ''' Example: 5200 from p_44 and 5200 from this routine give 10400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("44A")
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
                mConcepto.Exento = mConcepto.Total
                mCONCEPTOS("EX44").Total += mConcepto.Exento
            Else
                'SE TOMA EL SALDO FINAL DE LA TABLA DE TRABAJADORES
                If mSALDOS("54A") IsNot Nothing Then
                    mConcepto.Total = mSALDOS("54A").Saldo
                    mConcepto.Exento = mSALDOS("54A").Saldo
                End If
                mConcepto.Total += mCONCEPTOS("42").Total
                mConcepto.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total += mConcepto.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery vouchers (45) for the settlement. The amount is either captured or derived from the
    ''' wage, days and a parameter factor. The amount is then split against a per-day exemption
    ''' limit, which also counts what was already paid this month.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Dias As Integer
            Dim uma As Double
            Dim Semanal As Double
            Dim Excento As Double
            Dim Vale As Double
            Dim DiasLaborados As Integer
            Dim CteVale As Double
            Dim Total As Double
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mAcumulados As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Ausentismos As Double
            'esto limita las inasistencias a lo vigente o a lo trabajado
            Ausentismos = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(Trabajador.Clave.Trim, Periodo.Ejercicio, Periodo.MesAcumula)
            Ausentismos += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(Trabajador.Clave.Trim, Periodo.Ejercicio, Periodo.MesAcumula)

            ' Days come from DVIG when only DVIG is nonzero, and from DNOM whenever DNOM is
            ' nonzero. With both at zero, Dias stays 0. Seventh-day (SEPD) and pending (DPEND)
            ' days are then added.
            If mConcepto("DVIG").Total <> 0 And mConcepto("DNOM").Total = 0 Then
                Dias = mConcepto("DVIG").Total
            ElseIf mConcepto("DVIG").Total = 0 And mConcepto("DNOM").Total <> 0 Then
                Dias = mConcepto("DNOM").Total
            ElseIf mConcepto("DVIG").Total <> 0 And mConcepto("DNOM").Total <> 0 Then
                Dias = mConcepto("DNOM").Total
            End If

            Dias = Dias + mConcepto("SEPD").Total + mConcepto("DPEND").Total

            uma = CDbl(IIf(mConcepto("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            ' Semanal/30 reduces back to the daily base, so the exempt limit is one daily base per
            ' day. Example: base 100 over 15 days gives 1500.
            Semanal = uma * 30
            CteVale = Semanal / 30
            Excento = CteVale * Dias

            Dim aux1 As Double = 0
            Vale = 0
            mConcepto("45").Total = Vale
            ' Captured Cap1 is the voucher amount. Otherwise the amount is SueldoDiario times days
            ' times a factor: ValesDespensaSp when the worker type starts with S, and
            ' ValesDespensaCp otherwise. Example: wage 300, 15 days and factor 0.1 give 450.
            If mConcepto("45").Capturado Then
                aux1 = mConcepto("45").Cap1
            Else
                If Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    aux1 = gPARAMS02.ValesDespensaSp
                Else
                    aux1 = gPARAMS02.ValesDespensaCp
                End If
                aux1 = Trabajador.SueldoDiario * Dias * aux1
            End If
            Vale = aux1

            mConcepto("45").Total = Vale

            ' The exempt split is done only for a nonzero total with Cap2 at zero. Otherwise
            ' Exento, Gravado, EX49, EXEN and PGR1 are not touched.
            If mConcepto("45").Total <> 0 And mConcepto("45").Cap2 = 0 Then

                If Excento > 0 Then
                    If mConcepto("45").Total + mANUALES("45").AcumuladoMensual > Excento Then
                        '22/10/2010 16/05/2013
                        Vale = Excento
                    End If
                End If


                '17/05/2006
                If Vale - CDbl(Decimal.Truncate(Vale)) > 0.5 Then
                    Vale = Decimal.Add(Decimal.Truncate(Vale), Decimal.One)
                Else
                    Vale = Decimal.Truncate(Vale)
                End If
                '22/10/2010
                Dim EX49 As Double = CDbl(IIf(mConcepto("45").Total + mANUALES("45").AcumuladoMensual <= Excento, mConcepto("45").Total, Excento))
                mConcepto("EX49").Total = EX49
                mConcepto("EXEN").Total += mConcepto("EX49").Total
                mConcepto("PGR1").Total += (mConcepto("45").Total - mConcepto("EX49").Total)
                mConcepto("45").Exento = EX49
                mConcepto("45").Gravado = mConcepto("45").Total - mConcepto("45").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher complement (45A). Only a captured concept produces an amount; otherwise Total stays
    ''' at the 0 set at the start and 0 is added to PGR1. The worker's kardex is reloaded before any
    ''' counting.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Dias As Double
            Dim DiasLaborados As Double
            Dim MaxMes As Double
            Dim Vale As Double
            Dim uma As Double

            'VALES DE DESPENSA *************************************************************
            mConcepto("45A").Total = 0

            'LEER UN NUEVO KARDEX
            '01/10/2007
            '17/05/2006
            Trabajador.LoadKardexBasico()

            'caida del sistema
            Dim DiasMes As Double = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))

            Dim DiasPeriodo As Double
            ' Period days are worked (DVIG), vacation (DVAC), seventh-day (SEPD) and pending
            ' (DPEND) days, minus absences (DAUS), plus DIASO. All of these must be filled by the
            ' day-count steps first.
            DiasPeriodo = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mConcepto("SEPD").Total + mCONCEPTOS("DPEND").Total
            DiasPeriodo = DiasPeriodo - mCONCEPTOS("DAUS").Total
            DiasPeriodo = DiasPeriodo + mCONCEPTOS("DIASO").Total

            Dim DiasAcumulado As Double
            DiasAcumulado = mACUMULADOS("DVIG").AcumuladoMensual + mACUMULADOS("DVAC").AcumuladoMensual + mACUMULADOS("SEPD").AcumuladoMensual + mACUMULADOS("DPEND").AcumuladoMensual
            DiasAcumulado = DiasAcumulado - mACUMULADOS("DAUS").AcumuladoMensual
            DiasAcumulado = DiasAcumulado + mACUMULADOS("DIASO").AcumuladoMensual

            Dim DiasLab As Double
            DiasLab = DiasPeriodo + DiasAcumulado

            ' The monthly ceiling is 30 daily bases, rounded to a whole amount, using the UMA when
            ' AplicaUma is SI and the minimum wage otherwise.
            Dim uma3 As Double = CDbl(IIf(mConcepto("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim mensual As Double = uma3 * 30
            mensual = Math.Round(mensual, 0)

            If mConcepto("45A").Capturado Then
                If mConcepto("45A").Cap2 <> 0 Then
                    mConcepto("45A").Total = mConcepto("45A").Cap2
                Else
                    ' Cap2 is a direct amount and is not capped. Otherwise Cap1 is a monthly
                    ' amount prorated over the period days and held to the ceiling. Example: Cap1
                    ' 3000 over 15 days gives 1500, which is reduced to the ceiling when the
                    ' ceiling is lower.
                    mConcepto("45A").Total = mConcepto("45A").Cap1 / 30 * DiasPeriodo
                    If mConcepto("45A").Total > mensual Then
                        mConcepto("45A").Total = mensual
                    End If

                End If
            Else
            End If

            ' The whole amount is taxable and is added to PGR1.
            mConcepto("PGR1").Total += mConcepto("45A").Total
            mConcepto("45A").Exento = 0
            mConcepto("45A").Gravado = mConcepto("45A").Total - mConcepto("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings box payout (49Y): a captured Cap1 is the amount, and otherwise the balance 64 is
    ''' used when it exists. No exempt split is set.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("49Y")
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mConcepto.Capturado Then
                mConcepto.Total = mConcepto.Cap1
            Else
                If mSALDOS("64") IsNot Nothing Then
                    ' The amount is read from the 64 (savings box) balance.
                    mConcepto.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings box interest (49Z) comes only from a captured Cap1. When not captured, the concept
    ''' is left as it came in.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("49Z")
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mConcepto.Capturado Then
                mConcepto.Total = mConcepto.Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full settlement calculation on one set of collections in a fixed order. Each step
    ''' traps its own errors, so the outer handler here only catches what escapes a step, and a
    ''' failing step does not stop the ones after it. Steps communicate only through the concept,
    ''' annual and saldo collections.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            'ESTOS SON LOS DIAS Y EXCEPCIONES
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
            'si es semanal
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                ' The seventh-day count runs only when the period category is SEMANAL, so SEPD
                ' keeps its incoming value for other periods.
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '************************************
            'PERCEPCIONES
            '************************************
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
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 10 must precede the Sunday premium and the others that add to PGR1.
            ' p_20A_VacacionesProporcion follows the base vacation step and comes before the prima
            ' vacacional step, so the days it copies into concept 21 are in place.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Year-end bonus, indemnity, twenty-day indemnity, retirement bonus and seniority
            ' premium are all computed before c_EXENTOS_INDEMNIZACION_ runs on their totals.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_42_FondoAhorro runs before both fund liquidations because they add concept 42's
            ' total. p_44 must precede p_44A, because p_44 assigns EX44 and p_44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '17/02/2016
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' After all earnings are set, adjustments run, and then the earnings, exempt and
            ' taxable totals are aggregated. The deduction steps below run only after these totals
            ' exist.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Sección DEDUCCIONES
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Income tax receives the finiquito's AplicaPagoSubs flag. The vouchers deduction
            ' follows earning 45 so that it can read that total.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS("DVIG").Total > 0 Then
                ' The housing credit runs only when worked days are positive.
                ' d_66_SEGURO_VIVIENDA_FIN_ is gated the same way and also requires concept 56 to
                ' be nonzero, so it must come after this step.
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '******************************************************************
            'CONCEPTOS DE PROVISIONES IMSS
            '******************************************************************
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '******************************************************************
            'PROVISIONES
            '******************************************************************
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '******************************************************************
            'TOTALES
            '******************************************************************
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '02/01/2017
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the whole settlement income tax calculation to
    ''' MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, together with whether the subsidy is paid. Being
    ''' Overridable, this step can be replaced by a subclass.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal AplicaPagoSubs As Boolean) As Object
        Try

            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function


    'DEDUCCIONES
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vouchers deduction (53). A captured Cap1 is used as is. Otherwise the deduction equals
        ' earning 45, with a negative total floored at 0. This must run after the vouchers earning
        ' has been computed.
        Try
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mConcepto("53").Capturado Then
                mConcepto("53").Total = mConcepto("53").Cap1
            Else
                If mConcepto("45").Total < 0 Then
                    mConcepto("53").Total = 0
                Else
                    mConcepto("53").Total = mConcepto("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund refund (54B). Captured: the first nonzero of Cap1, Cap2 and Cap3. Otherwise
    ''' both fund balances, plus twice this period's concept 42, minus what 54B has accumulated this
    ''' year. Example: 5000 + 5000 + 2*200 - 400 = 10000. Without a 54 balance, the uncaptured
    ''' concept keeps its incoming total.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim ac As Double = mANUALES("54B").AcumuladoAnual
            mConcepto = mCONCEPTOS("54B")
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                'SE TOMA EL SALDO FINAL DE LA TABLA DE TRABAJADORES
                If mSALDOS("54") IsNot Nothing Then
                    mConcepto.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS("42").Total * 2) - ac
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Union dues (58) start from 0 on every call. Captured Cap1 is used as is. Otherwise only
        ' workers with nonzero DVIG and CategoriaFactor S pay: the fixed CuotaSindicalMonto when
        ' it is set, and otherwise 3% of SueldoDiario per day over DVIG plus DPEND minus DAUS.
        ' Example: wage 300 and 12 + 0 - 2 = 10 days give 90.
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mAcumulados As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERC_DEDU As Double
            Dim Uma As Double
            Uma = CDbl(IIf(mConcepto("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            mConcepto("58").Total = 0
            If mConcepto("58").Capturado Then
                mConcepto("58").Total = mConcepto("58").Cap1
            Else
                'cuota sindical
                If mConcepto("DVIG").Total <> 0 Then
                    If Trabajador.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                        mConcepto("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If Trabajador.CategoriaFactor.Trim = "S" Then
                            '16/01/2009
                            PERC_DEDU = mConcepto("DVIG").Total + mConcepto("DPEND").Total - mConcepto("DAUS").Total
                            '17/02/2009
                            mConcepto("58").Total = Trabajador.SueldoDiario * 0.03 * PERC_DEDU
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to company keys 009 and 012, with CategoriaFactor S and at least one payroll
    ''' day. When not captured, it tops up the month's deduction to 69. Example: 40 already deducted
    ''' gives 29. With 69 or more already deducted, Total is not touched.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mAcumulados As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then
                If Trabajador.CategoriaFactor.Trim = "S" And Conceptos("DNOM").Total >= 1 Then
                    If mCONCEPTOS("58A").Capturado Then
                        mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1
                    Else
                        If mAcumulados("58A").AcumuladoMensual < 69 Then
                            Conceptos("58A").Total = (69 - mAcumulados("58A").AcumuladoMensual)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same gates as concept 58A, with a monthly ceiling of 5. Example: 3 already deducted gives 2.
    ''' With 5 or more already deducted, the uncaptured Total is left unchanged.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mAcumulados As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

            If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then
                If Trabajador.CategoriaFactor.Trim = "S" And Conceptos("DNOM").Total >= 1 Then
                    If mCONCEPTOS("58B").Capturado Then
                        mCONCEPTOS("58B").Total = mCONCEPTOS("58B").Cap1
                    Else
                        If mAcumulados("58B").AcumuladoMensual < 5 Then
                            Conceptos("58B").Total = (5 - mAcumulados("58B").AcumuladoMensual)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    'CONCEPTOS MISCELANEOS *****AQUI INICIA LA FUNCION********************************

    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Housing insurance (66) applies only when concept 56 has a nonzero total, and is 0
        ' otherwise. When not captured, it completes PolizaSeguroInfonavit for the bimester.
        ' Example: a policy of 15 with 10 already accumulated gives 5.
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS = mANUALES

            '28/10/2009
            If mCONCEPTOS("56").Total <> 0 Then
                'SEGURO VIVIENDA
                If mConcepto("66").Capturado Then
                    mConcepto("66").Total = mConcepto("66").Cap1
                Else
                    If mACUMULADOS("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mConcepto("66").Total = gPARAMS02.PolizaSeguroInfonavit - mACUMULADOS("66").AcumuladoBimestral
                    Else
                        mConcepto("66").Total = 0
                    End If
                End If
            Else
                mConcepto("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity days as absence rows of type I. Cut dates are used when
    ''' TipoCorteIncapacidades is A, and period dates otherwise. The window starts at FechaUltimoMov
    ''' when that date falls inside it. Without an absence table the count is 0.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim rows As DataRow()
            Dim IncapacidadCorta As Integer = 0
            Dim IncapacidadLarga As Integer = 0
            Dim strw As String
            Dim tabla As DataTable
            Dim dia As Integer = 0
            Dim finicio As Date
            Dim ffin As Date
            If mConcepto("DINCAP").Capturado Then
                mConcepto("DINCAP").Total = mConcepto("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    finicio = Periodo.FechaCorteInicial
                    ffin = Periodo.FechaCorteFinal
                Else
                    finicio = Periodo.FechaInicial
                    ffin = Periodo.FechaFinal
                End If
                If Trabajador.FechaUltimoMov >= finicio And Trabajador.FechaUltimoMov <= ffin Then
                    '01/02/2008
                    finicio = Trabajador.FechaUltimoMov
                End If
                tabla = Trabajador.GetAusentismos
                If Not tabla Is Nothing Then
                    strw = "(fecha_ausentismo>=#" & Format(finicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(ffin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    rows = tabla.Select(strw)
                    dia = rows.Length
                End If
                mConcepto("DINCAP").Total = dia
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absences (DIASF) are counted only when PagoVigencia is NO. Under any other
    ''' setting, an uncaptured concept keeps its incoming values. The count is the number of
    ''' gdtFALTAS rows whose cve146 column matches the worker key, capped at 6 for payroll type 1.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0
            Dim strw As String
            Dim rows As DataRow()
            Dim finicio As Date
            Dim ffin As Date
            If mConcepto("DIASF").Capturado = True Then
                mConcepto("DIASF").Total = mConcepto("DIASF").Cap1
            Else
                'para las incapacidades por faltas por tipo de corte
                'cuando son faltas el corte es cada 15 dias
                If gPARAMS02.PagoVigencia = "NO" Then
                    '02/02/2016
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finicio = Periodo.FechaCorteInicial
                        ffin = Periodo.FechaCorteFinal
                    Else
                        finicio = Periodo.FechaInicial
                        ffin = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= finicio And Trabajador.FechaUltimoMov <= ffin Then
                        finicio = Trabajador.FechaUltimoMov
                    End If

                    strw = "(cve146='" & Trabajador.Clave.Trim & "')"
                    rows = gdtFALTAS.Select(strw)
                    Dias = rows.Length
                    'LIMITAR LAS FALTAS A MENOS DE 6 DIAS
                    '01/07/2009
                    '02/02/2016
                    If Trabajador.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6
                    mConcepto("DIASF").Cap1 = Dias
                    mConcepto("DIASF").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked days (DVIG) net of vacation days, so DVAC must already be set. A nonzero Cap1 or a
    ''' set Capturado flag makes Cap1 the value. Otherwise, when PagoConfianza is true for a worker
    ''' type other than SA in a month-end period, a period of 15 or more days with more than 15
    ''' worked days is paid as a flat 15.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Dias As Integer = 0
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mConcepto("DVIG").Cap1 <> 0 = True Or mConcepto("DVIG").Capturado = True Then
                mConcepto("DVIG").Total = mConcepto("DVIG").Cap1
            Else

                If gPARAMS02.PagoConfianza = True Then
                    If Trabajador.TipoTrabajador.Trim <> "SA" And Periodo.IsMesFin = True Then
                        'PAGA INTEGRA
                        If Periodo.Dias >= 15 And Trabajador.DiasTrabajados > 15 Then
                            mConcepto("DVIG").Total = 15 - mConcepto("DVAC").Total
                        Else
                            'si labora mas de 15 dias
                            mConcepto("DVIG").Total = CDbl(Trabajador.DiasTrabajados) - mConcepto("DVAC").Total
                        End If
                    Else
                        mConcepto("DVIG").Total = CDbl(Trabajador.DiasTrabajados) - mConcepto("DVAC").Total
                    End If
                Else
                    'TIPO DE COBRO HONORARIOS
                    mConcepto("DVIG").Total = CDbl(Trabajador.DiasTrabajados) - mConcepto("DVAC").Total
                End If
            End If
            ' Subtracting vacation days can go below zero, so the result is floored at 0.
            If mConcepto("DVIG").Total < 0 Then
                mConcepto("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE within the period's cut window into DAUS,
    ''' then subtracts them from DVIG with a floor of 0. DVIG must already hold its value. A second
    ''' call subtracts the same absences again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Dias As Integer
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim tabla As DataTable
            Dim rows As DataRow()
            Dim strw As String

            ' The month before the cut end, wrapping to December of the previous year when the cut
            ' end falls in January.
            Dim Mes As Integer = CInt(Periodo.FechaCorteFinal.Month.ToString) - 1
            Dim Año As Integer = CInt(Periodo.FechaCorteFinal.Year.ToString)
            If Not Mes > 0 Then
                Mes = 12
                Año -= 1
            End If
            ' These dates span the 23rd of that previous month to the 22nd of the cut-end month.
            ' The strings are day-first and are parsed by CDate under the current culture.
            Dim Int_FechaInicialAcum As Date = CDate("23" & "/" & Mes & "/" & Año)
            Dim Int_FechaFinalAcum As Date = CDate("22" & "/" & Periodo.FechaCorteFinal.Month.ToString & "/" & Periodo.FechaCorteFinal.Year.ToString)

            tabla = Trabajador.GetAusentismos
            If Not tabla Is Nothing Then
                strw = "(fecha_ausentismo>=#" & Format(Periodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Periodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                rows = tabla.Select(strw)
                Dias = rows.Length
            End If

            mConcepto("DAUS").Total = 0
            mConcepto("DAUS").Total = Dias

            mConcepto("DVIG").Total -= mConcepto("DAUS").Total
            If mConcepto("DVIG").Total < 0 Then
                mConcepto("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay (TOTA) is earnings minus deductions, rounded to a whole amount. The rounding
    ''' difference goes into REDO and is added to DEDU, so earnings minus deductions still equals
    ''' the rounded net. Example: 1234.56 becomes 1235, REDO is -0.44, and DEDU drops by 0.44.
    ''' Math.Round rounds exact halves to the even whole number.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Conceptos("TOTA").Total = Conceptos("PERC").Total - Conceptos("DEDU").Total
            Dim tota As Double = Math.Round(Conceptos("TOTA").Total, 0)
            Dim red As Double = Conceptos("TOTA").Total - tota
            red = Math.Round(red, 2)
            Conceptos("REDO").Total = red
            '30/05/2007
            Conceptos("TOTA").Total = tota
            Conceptos("DEDU").Total += Conceptos("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the indemnity exemptions through MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_, working on
    ''' the concept totals computed before it in the driver.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

End Class
