' Computes the line items of a final employee settlement and runs them in a fixed pipeline. Each
' method receives the worker, the period and a collection of concept entries keyed by code. It
' writes Total, Exento, Gravado and Cap1 to Cap3 on those entries, and a set Capturado flag
' usually replaces the formula with the captured values. Day counters such as DVIG, DAUS, DVAC and
' DNOM are filled first and read by later amount formulas, and entries like DVAC, 21, EX10, 40B
' and 45 carry results from one method to the next. Rates and limits come from the global
' gPARAMS02 settings object and from global DataTables.
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' These are settlement formulas built on CLS_CALDENOR_CV. Each method reads and writes concept
''' entries by code in a shared collection, so call order decides which values a method sees.
''' Methods that add their taxable part to PGR1 with += count it again if called twice. Each method
''' catches its own errors, shows them in a MessageBox and returns no value.
''' </summary>
Public Class CLS_CALDENOR_CV_fin
    Inherits CLS_CALDENOR_CV

    Private OPERACION As String

#Region "METODOS_PERCEPCIONES"

    ''' <summary>
    ''' Computes overtime concepts 10, 11, 17 and 18, and splits 10, 17 and 18 into exempt and
    ''' taxable parts against one shared exempt ceiling. The ceiling is the daily base (UMA or
    ''' minimum wage, chosen by the concept's Exento_UMA flag) times 5. It doubles when concept 10
    ''' has 9 or more hours in Cap1. EX10 and EX17 record how much of the ceiling is already used,
    ''' so 17 and 18 only receive what remains.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION
                                         )
        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        '-----------------------------------------------
        Dim DiasTrab As Integer
        Dim HORAS_EXTRAS_Exentas As Integer
        Dim HORAS_EXTRAS_A_Exentas As Integer
        Dim HORAS_EXTRAS_No_Exentas As Integer
        '---------
        Dim DiasPagados As Integer
        Dim DiasNDescanso As Integer
        Dim DiasNDescanso7 As Integer
        Dim Dias2L As Integer
        '---------
        Dim FactorHrE As Double
        Dim Factor1 As Double
        Dim Factor2 As Double
        Dim FactorXFun As Double = 1
        Dim TipoHE As String
        '---------
        Dim LUNES_CRUZ As String
        Dim MARTES_CRUZ As String
        Dim MIERCOLES_CRUZ As String
        Dim JUEVES_CRUZ As String
        Dim VIERNES_CRUZ As String
        Dim SABADO_CRUZ As String
        Dim DOMINGO_CRUZ As String
        Dim FactorE As Integer
        Dim n1 As Integer
        Dim SalarioPar As Boolean
        Dim Cadena As String
        '----------
        Dim p As Double
        Dim liqEXT As Boolean
        '-----------------------------------------------
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            '---------------------------
            CONCEPTOS.Item("10").Total = 0
            CONCEPTOS.Item("11").Total = 0
            CONCEPTOS.Item("EX10").Total = 0
            '-----------------------------------------------
            FactorE = IIf(CONCEPTOS.Item("10").Cap1 < 9, 1, 2)
            If CONCEPTOS.Item("10").Capturado = True Then
                '-----------------------------------------------
                If CONCEPTOS.Item("10").Cap1 <> 0 And CONCEPTOS.Item("10").Cap2 = 0 Then CONCEPTOS.Item("10").Total = (TRABAJADOR.SueldoDiario / 8) * 2 * CONCEPTOS.Item("10").Cap1
                ' A Cap2 amount with no hours is taken as the total unchanged.
                If CONCEPTOS.Item("10").Cap1 = 0 And CONCEPTOS.Item("10").Cap2 <> 0 Then CONCEPTOS.Item("10").Total = CONCEPTOS.Item("10").Cap2

                ' IIf evaluates both candidate values and returns one. The daily base is UMA when
                ' the concept's Exento_UMA flag is set, otherwise the minimum wage.
                Dim sMontoDiario As Double = IIf(CONCEPTOS.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Example: a base of 100 with FactorE 1 gives a ceiling of 100 × 5 × 1 = 500. With
                ' 10 hours captured, FactorE is 2 and the ceiling is 1000.
                Dim dMontoExentoH As Double = sMontoDiario * 5 * FactorE
                ' When the worker's daily wage does not exceed the minimum wage, the whole amount
                ' is exempt and nothing is added to PGR1. This test compares against the minimum
                ' wage even when the ceiling uses UMA.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.Item("EX10").Total = CONCEPTOS.Item("10").Total
                    CONCEPTOS.Item("10").Exento = CONCEPTOS.Item("10").Total
                    CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                Else
                    ' Half of the overtime is exempt as long as that half fits under the ceiling,
                    ' and the other half goes to PGR1. Example: a total of 600 and a ceiling of
                    ' 500 give 300 exempt and 300 taxable.
                    If CONCEPTOS.Item("10").Total / 2 <= (dMontoExentoH) Then
                        CONCEPTOS.Item("EX10").Total = CONCEPTOS.Item("10").Total / 2
                        CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("10").Total / 2
                        CONCEPTOS.Item("10").Exento = CONCEPTOS.Item("10").Total / 2
                        CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                    Else
                        ' When half the total exceeds the ceiling, only the ceiling is exempt and
                        ' the rest is taxable. Example: a total of 1400 and a ceiling of 500 give
                        ' 500 exempt and 900 added to PGR1.
                        CONCEPTOS.Item("EX10").Total = dMontoExentoH
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("10").Total - dMontoExentoH)
                        CONCEPTOS.Item("10").Exento = dMontoExentoH
                        CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                    End If
                End If
            End If
            ' Concept 11 holds triple-rate hours and is fully taxable. Example: a daily wage of
            ' 400 and 2 hours give 400 / 8 × 3 × 2 = 300, all of it added to PGR1.
            If CONCEPTOS.Item("11").Capturado = True Then
                CONCEPTOS.Item("11").Total = (TRABAJADOR.SueldoDiario / 8) * 3 * CONCEPTOS.Item("11").Cap1
                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("11").Total
                CONCEPTOS.Item("11").Exento = 0
                CONCEPTOS.Item("11").Gravado = CONCEPTOS.Item("11").Total - CONCEPTOS.Item("11").Exento
            End If

            '---------------------------
            If CONCEPTOS.Item("17").Capturado = True Then
                '-----------------------------------------------
                If CONCEPTOS.Item("17").Cap1 <> 0 And CONCEPTOS.Item("17").Cap2 = 0 Then CONCEPTOS.Item("17").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS.Item("17").Cap1
                ' The line above reads concept 17's Cap1 as whole days at double the daily wage,
                ' not as hours: 2 days at 400 give 1600. Here, a Cap2 amount with Cap1 zero is
                ' taken as the total.
                If CONCEPTOS.Item("17").Cap1 = 0 And CONCEPTOS.Item("17").Cap2 <> 0 Then CONCEPTOS.Item("17").Total = CONCEPTOS.Item("17").Cap2

                Dim sMontoDiario As Double = IIf(CONCEPTOS.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The ceiling for 17 is built the same way as for 10, using concept 10's FactorE
                ' and 17's own Exento_UMA flag for the base.
                Dim dMontoExentoH As Double = sMontoDiario * 5 * FactorE

                ' Same minimum-wage rule as concept 10: EX17 and Exento equal the whole total, and
                ' nothing is added to PGR1.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.Item("EX17").Total = CONCEPTOS.Item("17").Total
                    CONCEPTOS.Item("17").Exento = CONCEPTOS.Item("17").Total
                    CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                Else
                    ' The ceiling is shared, so half of 17 plus what 10 already used must fit
                    ' under it. Example: a ceiling of 500, EX10 of 300 and a 17 total of 800 give
                    ' 400 + 300 = 700, which exceeds 500, so the else branch applies.
                    If CONCEPTOS.Item("17").Total / 2 + CONCEPTOS.Item("EX10").Total <= (dMontoExentoH) Then
                        CONCEPTOS.Item("EX17").Total = CONCEPTOS.Item("17").Total / 2
                        CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("17").Total / 2
                        CONCEPTOS.Item("17").Exento = CONCEPTOS.Item("17").Total / 2
                        CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                    Else
                        ' Continuing the example, EX17 = 500 − 300 = 200 is exempt, and 800 − 200
                        ' = 600 is added to PGR1.
                        CONCEPTOS.Item("EX17").Total = dMontoExentoH - CONCEPTOS.Item("EX10").Total
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("17").Total - CONCEPTOS.Item("EX17").Total)
                        CONCEPTOS.Item("17").Exento = dMontoExentoH - CONCEPTOS.Item("EX10").Total
                        CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                    End If
                End If
            End If

            '---------------------------
            If CONCEPTOS.Item("18").Capturado = True Then
                '-----------------------------------------------
                If CONCEPTOS.Item("18").Cap1 <> 0 And CONCEPTOS.Item("18").Cap2 = 0 Then CONCEPTOS.Item("18").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS.Item("18").Cap1
                ' Concept 18 follows the same rules as 17: Cap1 counts days at double the daily
                ' wage (the line above), or a Cap2 amount is taken here.
                If CONCEPTOS.Item("18").Cap1 = 0 And CONCEPTOS.Item("18").Cap2 <> 0 Then CONCEPTOS.Item("18").Total = CONCEPTOS.Item("18").Cap2

                Dim sMontoDiario As Double = IIf(CONCEPTOS.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim dMontoExentoH As Double = sMontoDiario * 5 * FactorE

                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.Item("EX18").Total = CONCEPTOS.Item("18").Total
                    CONCEPTOS.Item("18").Exento = CONCEPTOS.Item("18").Total
                    CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                Else
                    ' Concept 18 receives whatever is left after both 10 and 17. Example: a
                    ' ceiling of 1000, EX10 of 300, EX17 of 200 and an 18 total of 800 give 400 +
                    ' 500 = 900, which fits under 1000, so 400 is exempt and 400 is taxable.
                    If CONCEPTOS.Item("18").Total / 2 + CONCEPTOS.Item("EX10").Total + CONCEPTOS.Item("EX17").Total <= (dMontoExentoH) Then
                        CONCEPTOS.Item("EX18").Total = CONCEPTOS.Item("18").Total / 2
                        CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("18").Total / 2
                        CONCEPTOS.Item("18").Exento = CONCEPTOS.Item("18").Total / 2
                        CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                    Else
                        ' Otherwise 18 gets only the remainder. Example: a ceiling of 500, EX10 of
                        ' 300 and EX17 of 100 give EX18 = 100, and the rest of 18 goes to PGR1.
                        CONCEPTOS.Item("EX18").Total = dMontoExentoH - CONCEPTOS.Item("EX10").Total - CONCEPTOS.Item("EX17").Total
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("18").Total - CONCEPTOS.Item("EX18").Total)
                        CONCEPTOS.Item("18").Exento = dMontoExentoH - CONCEPTOS.Item("EX10").Total - CONCEPTOS.Item("EX17").Total
                        CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                    End If
                End If
            End If
            '-----------------------------------------------

        Catch ex As Exception
            ' An exception stops the remaining concepts in this method; entries already written
            ' keep their new values.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium (concept 19) as Sundays × daily wage × gPARAMS02.PrimaDominical,
    ''' with up to one daily base per Sunday exempt. Cap2 holds Sundays that skip the eligibility
    ''' checks. Cap1 holds Sundays that first pass exclusions by worker type, department, position
    ''' and Sunday rest day. Only the taxable part is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        '-----------------------------------------------
        Dim FactorP As Double
        Dim FactorN As Double
        '-----------------------------------------------
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            '---------------------------

            If CONCEPTOS.Item("19").Cap1 <> 0 Or CONCEPTOS.Item("19").Cap2 <> 0 Or CONCEPTOS.Item("19").Capturado = True Then
                ' Cap2 is checked first, so when both counts are set, Cap2 is used and Cap1 is
                ' ignored.
                If CONCEPTOS.Item("19").Cap2 <> 0 Then
                    ' Example: Cap2 = 2, a daily wage of 400 and a premium factor of 0.25 give 2 ×
                    ' 400 × 0.25 = 200.
                    CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim sMontoDiario As Double = IIf(CONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exempt ceiling is one daily base per Sunday: a base of 100 and 2 Sundays
                    ' give 200. The 200 total above is therefore fully exempt. A daily wage of 600
                    ' would give 300, of which 200 is exempt and 100 goes to PGR1.
                    If CONCEPTOS.Item("19").Total > sMontoDiario * CONCEPTOS.Item("19").Cap2 Then
                        CONCEPTOS.Item("EX19").Total = sMontoDiario * CONCEPTOS.Item("19").Cap2
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("19").Total - sMontoDiario * CONCEPTOS.Item("19").Cap2)
                        CONCEPTOS.Item("19").Exento = sMontoDiario * CONCEPTOS.Item("19").Cap2
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    Else
                        CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    End If
                ElseIf CONCEPTOS.Item("19").Cap1 <> 0 Then
                    '---------------------------
                    '--PONER VALIDACIONES PARA LOS QUE NO TIENEN DERECHO A PD

                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) Then
                        ' The check above is a substring search: any nonzero InStr position counts
                        ' as True, so the worker's type matches if it appears anywhere in the
                        ' configured string. An excluded worker has Capturado cleared, and the
                        ' method exits without touching Total, Exento or EX19.
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Same substring test, against the department exclusion string.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) Then
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Same substring test, against the position exclusion string.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) Then
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' A worker with Sunday as either rest day gets no premium; both rest-day
                    ' values are trimmed before comparing with "DOMINGO".
                    If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Same formula and exemption split as the Cap2 branch, using the Cap1 count.
                    CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim sMontoDiario As Double = IIf(CONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If CONCEPTOS.Item("19").Total > sMontoDiario * CONCEPTOS.Item("19").Cap1 Then
                        CONCEPTOS.Item("EX19").Total = sMontoDiario * CONCEPTOS.Item("19").Cap1
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("19").Total - sMontoDiario * CONCEPTOS.Item("19").Cap1)
                        CONCEPTOS.Item("19").Exento = sMontoDiario * CONCEPTOS.Item("19").Cap1
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    Else
                        CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation pay owed at termination (concept 20A), stores its day count in DVAC,
    ''' and seeds concept 21 so the vacation premium is based on those days. Captured values take
    ''' priority. Otherwise the settlement key decides: key F09 reads a day count from a factor
    ''' table by years of service, and any other key prorates the annual entitlement since the last
    ''' anniversary.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        '-----------------------------------------------
        Dim VACACIONES_Proporcion As Double
        '-----------------------------------------------
        Dim dblSalarioVac As Double
        Dim dblPrimaVac As Double
        Dim NumeroAnios As Integer
        Dim CapDias As Double
        Dim DiasProporcion As Integer
        Dim FechaInicioEjerAct As Date
        Dim dblPrimaAniv As Double
        '-----------------------------------------------
        Try
            If CONCEPTOS.Item("20A").Capturado = True Then

                ' Captured Cap1 is a number of days at the daily wage; otherwise Cap2 is the
                ' amount. Example: 5 days at 400 give 2000, added in full to PGR1 and fully
                ' taxable.
                If CONCEPTOS.Item("20A").Cap1 <> 0 Then
                    CONCEPTOS.Item("20A").Total = CONCEPTOS.Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                Else
                    CONCEPTOS.Item("20A").Total = CONCEPTOS.Item("20A").Cap2
                End If

                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("20A").Total
                CONCEPTOS.Item("20A").Exento = 0
                CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento
            Else

                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    ' Clearing 21 lets the block at the end of the method fill 21's Cap1 with the
                    ' days computed here and mark 21 as captured. Any earlier capture of 21 is
                    ' discarded on both non-captured paths.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False
                    VACACIONES_Proporcion = 0
                    '-----------------------------------------------
                    'Calcular proporcion de vacaciones
                    '-----------------------------------------------
                    FechaInicioEjerAct = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' fnUltimoAniversario receives the hire date. When its result falls after the
                    ' termination date, the window start moves back one year so that it lands on
                    ' or before termination.
                    If mFINIQUITO.FechaBaja < FechaInicioEjerAct Then
                        FechaInicioEjerAct = DateAdd(DateInterval.Year, -1, FechaInicioEjerAct)
                    End If
                    '-----------------------------------------------
                    DiasProporcion = DateDiff(DateInterval.Day, FechaInicioEjerAct, mFINIQUITO.FechaBaja) + 1
                    '-----------------------------------------------
                    dblPrimaAniv = TRABAJADOR.PrestacionVacaciones / 365
                    ' VACACIONES_Proporcion is 0 at this point, so CapDias starts at 0.
                    CapDias = VACACIONES_Proporcion
                    ' Days owed are the annual entitlement prorated per calendar day over the
                    ' inclusive window. Example: an entitlement of 12 days and a 146-day window
                    ' give 12 / 365 × 146 = 4.8 days; at a daily wage of 400 the pay is 1920.
                    CapDias = CapDias + (dblPrimaAniv * DiasProporcion)

                    dblSalarioVac = CapDias * TRABAJADOR.SueldoDiario
                    '-----------------------------------------------
                    dblPrimaVac = (dblSalarioVac + CONCEPTOS.Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)
                    '-----------------------------------------------

                    CONCEPTOS.Item("20A").Cap1 = CapDias
                    ' The days are stored in Cap1 just above, which feeds DVAC and concept 21 at
                    ' the end of the method; the pay is added to PGR1.
                    CONCEPTOS.Item("20A").Total = dblSalarioVac
                    CONCEPTOS.Item("PGR1").Total += dblSalarioVac

                    CONCEPTOS.Item("20A").Exento = 0
                    CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' The F09 path also clears 21, so the block at the end of the method seeds it
                    ' from the table's day count.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim Anioantig As Integer
                    ' Years of service are the inclusive day count divided by 365 with integer
                    ' division, with a minimum of 1. Example: dates 1000 days apart give 1001 \
                    ' 365 = 2; dates 200 days apart give 0, which is raised to 1. The truncate
                    ' step leaves the integer unchanged.
                    Anioantig = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Anioantig = Anioantig \ 365
                    Anioantig = Decimal.Truncate(Anioantig)
                    Anioantig = IIf(Anioantig <= 0, 1, Anioantig)

                    CapDias = 0
                    Dim dt As DataTable
                    ' The factor table is looked up by company, the "SAE" and "SA" codes and the
                    ' years of service, and its first row is used.
                    dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anioantig)
                    If Not dt Is Nothing Then
                        Dim row As DataRow
                        row = dt.Rows(0)
                        ' A null VACACIONES_DIF counts as 0 days. If the table has no rows,
                        ' Rows(0) throws, the catch shows the message, and 20A keeps its previous
                        ' values.
                        CapDias = IIf(Not IsDBNull(row("VACACIONES_DIF")), row("VACACIONES_DIF"), 0)
                    End If

                    ' On the F09 path the pay is set but not added to PGR1.
                    CONCEPTOS.Item("20A").Cap1 = CapDias
                    CONCEPTOS.Item("20A").Total = CapDias * TRABAJADOR.SueldoDiario
                    CONCEPTOS.Item("20A").Exento = 0
                    CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento
                End If
            End If
            '-----------------------------------------------
            mCONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("20A").Cap1

            ' Concept 21 is seeded only when it has no Cap3 and is not captured. After either
            ' non-captured path above it qualifies, so 21 receives the vacation days and the
            ' Capturado flag. That flag sends p_21_PRIMA_VACACIONAL_FIN_ to its captured branch.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = CONCEPTOS.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the remaining vacation balance (concept 20B) at the daily wage; the amount is fully
    ''' taxable and is not added to PGR1. A captured Cap1 supplies the days. Otherwise, when the
    ''' settlement's PagaVac is "SI", the balance, entitlement and duration come from the first
    ''' matching row of the global gdtVACACIONESSALDOS table. With no matching row, or any other
    ''' PagaVac value, the days are 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim FINIQUITO As CLS_FINIQUITO = mFINIQUITO
            '-----------------------------------------------
            Dim SALDO As Integer = 0
            Dim PRESTACION As Integer = 0
            Dim DURACION As Integer = 0
            '-----------------------------------------------Buscar saldo de vacaciones
            If CONCEPTOS.Item("20B").Capturado = True Then
                ' The locals are Integer, so a fractional captured value is rounded to a whole
                ' number of days. Because PRESTACION and DURACION stay 0 on this path, the writes
                ' below reset 20B's Cap2 and Cap3 to 0.
                SALDO = CONCEPTOS.Item("20B").Cap1
            Else
                Dim resultados() As DataRow
                If FINIQUITO.PagaVac = "SI" Then
                    ' Single quotes in the worker key are doubled so the key stays a single string
                    ' literal inside the Select filter expression.
                    resultados = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(FINIQUITO.ClaveTrabajador, "'", "''") & "'")
                    If resultados.Length > 0 Then
                        SALDO = resultados(0).Item("SALDO")
                        PRESTACION = resultados(0).Item("PRESTACION")
                        DURACION = resultados(0).Item("DURACION")
                        '-----------------------------actualizar capturados
                        CONCEPTOS.Item("20B").Cap1 = SALDO
                        CONCEPTOS.Item("20B").Cap2 = PRESTACION
                        CONCEPTOS.Item("20B").Cap3 = DURACION
                    End If
                End If
            End If
            '-----------------------------------------------
            CONCEPTOS.Item("20B").Cap1 = SALDO
            ' These writes apply on every branch, so Cap1 to Cap3 end up holding the values that
            ' were actually used.
            CONCEPTOS.Item("20B").Cap2 = PRESTACION
            CONCEPTOS.Item("20B").Cap3 = DURACION
            ' Example: a balance of 6 days at a daily wage of 400 gives 2400, all of it Gravado.
            CONCEPTOS.Item("20B").Total = SALDO * TRABAJADOR.SueldoDiario
            CONCEPTOS.Item("20B").Exento = 0
            CONCEPTOS.Item("20B").Gravado = CONCEPTOS.Item("20B").Total
            '-----------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches to one of two vacation premium routines. The captured routine runs when concept
    ''' 21 is captured or has a nonzero Cap3; otherwise the proportional routine runs. Once
    ''' p_20A_VacacionesProporcion has seeded 21, the captured routine is the one reached.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        '-----------------------------------------------
        Try

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOSANUALES = mCONCEPTOSANUALES
            '---------------------------
            If CONCEPTOS.Item("21").Capturado = True Or CONCEPTOS.Item("21").Cap3 <> 0 Then
                Me.p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            Else
                Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Christmas bonus (concept 30) and its exempt part. A captured Cap1 or Cap2 is
    ''' taken as the amount. Otherwise, for any key but F09, the annual entitlement is prorated over
    ''' the days from 1 January of the termination year (or the later hire date) to termination,
    ''' less absences; F09 reads a day count from the factor table instead. The exempt ceiling is 30
    ''' daily bases less the year's accumulated EX30.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                            mFINIQUITO As CLS_FINIQUITO)

        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        '--------------------------------------------------------
        Dim FechaIngreso As Date
        Dim DiasTrab As Integer
        Dim CapDias As Integer
        Dim FactorAguinaldo As Double
        Dim SalarioTrab As Double
        '--------------------------------------------------------
        Dim TopeMontoDiario As Double
        '--------------------------------------------------------
        Dim dt As DataTable = Nothing
        Dim drAusentisMesA As DataRow() = Nothing
        Dim Filtro As String
        ' Assigning Nothing to an Integer gives 0, so when there is no absence table nothing is
        ' subtracted.
        Dim DiasAusent As Integer = Nothing
        '--------------------------------------------------------
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            '--------------------------------------------------------
            If CONCEPTOS.Item("30").Capturado = True Then
                '-----------------------------------------------
                If CONCEPTOS.Item("30").Cap1 <> 0 Then
                    CONCEPTOS.Item("30").Total = CONCEPTOS.Item("30").Cap1
                ElseIf CONCEPTOS.Item("30").Cap2 <> 0 Then
                    CONCEPTOS.Item("30").Total = CONCEPTOS.Item("30").Cap2
                Else
                    CONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' Key F09 takes its days from the factor table; every other key uses the calendar
                ' proration.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    '-----------------------------------------------
                    FechaIngreso = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' The window runs from 1 January of the termination year, or the hire date
                    ' if later, up to termination.
                    If mFINIQUITO.FechaIngreso >= FechaIngreso Then FechaIngreso = mFINIQUITO.FechaIngreso
                    '-----------------------------------------------Revisar Faltas
                    dt = TRABAJADOR.GetAusentismos()
                    If Not dt Is Nothing Then
                        ' Counts rows in the window with absence type F, P, X or S; each row
                        ' removes one day.
                        Filtro = "(fecha_ausentismo>=#" & Format(FechaIngreso, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        drAusentisMesA = dt.Select(Filtro)
                        DiasAusent = drAusentisMesA.Length
                    End If
                    '-----------------------------------------------
                    DiasTrab = DateDiff(DateInterval.Day, FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Example: a hire date before the year and termination on 30 June of a
                    ' non-leap year give 181 inclusive days; 3 matching absences leave 178.
                    DiasTrab = DiasTrab - DiasAusent
                    '-----------------------------------------------
                    FactorAguinaldo = TRABAJADOR.PrestacionAguinaldo / 365
                    CapDias = DiasTrab
                    ' Continuing the example, an entitlement of 15 days gives 15 / 365 × 178 ≈
                    ' 7.32 days, and at 400 a day about 2926.03. Cap3 keeps the worked days and
                    ' Cap1 the bonus days.
                    SalarioTrab = FactorAguinaldo * CapDias * TRABAJADOR.SueldoDiario
                    '----------------------------------------------
                    CONCEPTOS.Item("30").Cap3 = DiasTrab
                    CONCEPTOS.Item("30").Cap1 = FactorAguinaldo * CapDias
                    CONCEPTOS.Item("30").Total = SalarioTrab

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    '-----------------------------------------------
                    Dim Anioantig As Integer
                    ' Same years-of-service rule as in p_20A_VacacionesProporcion: inclusive days
                    ' integer-divided by 365, with a minimum of 1.
                    Anioantig = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Anioantig = Anioantig \ 365
                    Anioantig = Decimal.Truncate(Anioantig)
                    Anioantig = IIf(Anioantig <= 0, 1, Anioantig)

                    CapDias = 0
                    Dim dtFactores As DataTable
                    dtFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anioantig)
                    If Not dtFactores Is Nothing Then
                        Dim row As DataRow
                        row = dtFactores.Rows(0)
                        ' CapDias is an Integer here, so a fractional AGUINALDO_DIF value is
                        ' rounded to whole days, and a null counts as 0.
                        CapDias = IIf(Not IsDBNull(row("AGUINALDO_DIF")), row("AGUINALDO_DIF"), 0)
                    End If

                    CONCEPTOS.Item("30").Cap1 = CapDias
                    CONCEPTOS.Item("30").Total = CapDias * TRABAJADOR.SueldoDiario
                    '-----------------------------------------------
                End If
            End If
            '-----------------------------------------------
            '-----------------------------------------------Aplica exentos e indemnizaciones
            TopeMontoDiario = IIf(CONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Example: a base of 100 gives a ceiling of 3000. With 1000 already exempt this year,
            ' 2000 remains, so a 2926.03 bonus has 2000 exempt and 926.03 taxable.
            TopeMontoDiario = TopeMontoDiario - mANUALES.Item("EX30").AcumuladoAnual
            ' A negative remainder is floored to 0, which sends the bonus to the fully taxable
            ' branch below.
            TopeMontoDiario = IIf(TopeMontoDiario < 0, 0, TopeMontoDiario)


            ' A total above the remaining ceiling gets the ceiling exempt, and a total at or below
            ' it is fully exempt. A spent ceiling leaves everything taxable. Concept 30 is not
            ' added to PGR1 here.
            If CONCEPTOS.Item("30").Total > TopeMontoDiario And TopeMontoDiario > 0 Then
                CONCEPTOS.Item("EX30").Total = TopeMontoDiario
                CONCEPTOS.Item("30").Exento = TopeMontoDiario
                CONCEPTOS.Item("30").Gravado = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("30").Exento
            ElseIf CONCEPTOS.Item("30").Total <= TopeMontoDiario And TopeMontoDiario > 0 Then
                CONCEPTOS.Item("EX30").Total = CONCEPTOS.Item("30").Total
                CONCEPTOS.Item("30").Exento = CONCEPTOS.Item("30").Total
                CONCEPTOS.Item("30").Gravado = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("30").Exento
            ElseIf TopeMontoDiario = 0 Then
                CONCEPTOS.Item("EX30").Total = 0
                CONCEPTOS.Item("30").Exento = 0
                CONCEPTOS.Item("30").Gravado = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the indemnization amount (concept 32) without splitting it into exempt and taxable
    ''' parts; c_EXENTOS_INDEMNIZACION_ does that later in the pipeline. Under key F05, every branch
    ''' uses Cap3 as the daily rate instead of the worker's daily wage. A captured 32 under F05 also
    ''' falls through to those formulas.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            If oConcepto.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' When captured, Cap1 is a number of days at the daily wage; failing that, Cap2 or
                ' Cap3 is an amount; with all three zero, the Total is 0. Example: 90 days at 400
                ' give 36000.
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' The first nonzero source wins, in this order: a fixed seniority amount,
                    ' months at 30 days each, indemnization days, then seniority days. Example: 3
                    ' months at a daily wage of 400 give Cap1 = 90 and Total = 36000. When all
                    ' four are zero, concept 32 keeps whatever it already held.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 is back-computed as the equivalent number of days: 12000 / 400 =
                        ' 30.
                        oConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        oConcepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        oConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        oConcepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        oConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        oConcepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        oConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                        oConcepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Under F05, Cap3 acts as the daily rate: an amount of 12000 with Cap3 =
                        ' 300 gives Cap1 = 40.
                        oConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / oConcepto.Cap3
                        oConcepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        oConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        oConcepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * oConcepto.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        oConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        oConcepto.Total = mFINIQUITO.IndeminizacionDias * oConcepto.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        oConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                        oConcepto.Total = mFINIQUITO.AntiguedadDias * oConcepto.Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 32A from years of service; the whole amount is taxable. Without capture,
    ''' years are AntiguedadDias / 365, rounded up to the next whole year when the fraction is 0.49
    ''' or more, and otherwise kept as a fraction. For key F03, or when the worker's Antiguedad is
    ''' 15 or more, a formula sets Total. In those cases the formula also overrides a captured Cap2
    ''' amount.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            '--------------------------------------------------------
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SalMinimo As Double
            SalMinimo = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim CantAnios As Double
            '-----------------------------------------------
            If mCONCEPTOS.Item("32A").Capturado = True Then
                ' When captured, Cap1 is the number of years and Cap2 the amount.
                CantAnios = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                CantAnios = mFINIQUITO.AntiguedadDias
                CantAnios = CantAnios / 365
                ' Example: 2005 days give 5.49, rounded up to 6. 1900 days give about 5.21, which
                ' is kept unchanged rather than truncated.
                If CantAnios - Decimal.Truncate(CantAnios) >= 0.49 Then
                    CantAnios = Decimal.Truncate(CantAnios) + 1
                Else
                    CantAnios = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            '-----------------------------------------------
            If CantAnios > 0 Then
                '-----------------------------------------------
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Example: 6 years and a worker Antiguedad of 2 give Cap1 = 6 × 2 × 365 =
                    ' 4380, and at 400 a day, Total = 1752000. When both conditions hold, the
                    ' second block recomputes the same values.
                    mCONCEPTOS.Item("32A").Cap1 = CantAnios * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = CantAnios * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            '-----------------------------------------------
            'APLICA EXENTOS
            mCONCEPTOS.Item("32A").Exento = 0
            ' Nothing is exempted for 32A: the whole Total is Gravado, and nothing is added to
            ' PGR1 here.
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the retirement gratuity (concept 32B) to the captured Cap1 amount. When not captured,
    ''' Total is left unchanged, and no exempt split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("32B").Capturado = True Then
                CONCEPTOS.Item("32B").Total = CONCEPTOS.Item("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium (concept 33), with the daily rate capped at twice the daily
    ''' base (UMA when AplicaUma is "SI", otherwise the minimum wage). Captured input is either Cap1
    ''' days at the capped rate or a Cap2 amount. Otherwise the formula runs for key F03, or when
    ''' the worker's Antiguedad is 15 or more: days per year from PrimaAntiguedad × rounded years ×
    ''' capped rate. When neither applies, Total is unchanged; no exempt split is made here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            '-----------------------------------------------
            Dim SalMinimo As Double
            SalMinimo = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim AntigIndem As Double

            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: a base of 100 makes the cap 200, so a daily wage of 400 is paid at
                    ' 200 and a wage of 150 at 150. Ten captured days at a wage of 400 give 2000.
                    If mTRABAJADOR.SueldoDiario > SalMinimo * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalMinimo * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    AntigIndem = mFINIQUITO.Antiguedad
                    ' Years come from the settlement's Antiguedad, rounded up at a fraction of
                    ' 0.49 or more and down otherwise: 7.6 becomes 8 and 7.3 becomes 7.
                    If AntigIndem - Decimal.Truncate(AntigIndem) >= 0.49 Then
                        AntigIndem = Decimal.Truncate(AntigIndem) + 1
                    Else
                        AntigIndem = Decimal.Truncate(AntigIndem)
                    End If
                    '-----------------------------------------------
                    If mTRABAJADOR.SueldoDiario > SalMinimo * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: a cap of 200, PrimaAntiguedad of 12 and 8 years give 200 × 12 ×
                        ' 8 = 19200. Cap1 stores the 12 days per year, not the total days.
                        mCONCEPTOS.Item("33").Total = (SalMinimo * 2) * (mFINIQUITO.PrimaAntiguedad * AntigIndem)
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * (AntigIndem)
                    End If
                End If
                '-----------------------------------------------
                If mTRABAJADOR.Antiguedad >= 15 Then
                    '-----------------------------------------------
                    AntigIndem = mFINIQUITO.Antiguedad
                    ' The 15-year test reads the worker's Antiguedad, while the years used come
                    ' from the settlement's Antiguedad. For F03 with 15 or more years, this block
                    ' recomputes the same values.
                    If AntigIndem - Decimal.Truncate(AntigIndem) >= 0.49 Then
                        AntigIndem = Decimal.Truncate(AntigIndem) + 1
                    Else
                        AntigIndem = Decimal.Truncate(AntigIndem)
                    End If
                    '-----------------------------------------------
                    If mTRABAJADOR.SueldoDiario > SalMinimo * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (SalMinimo * 2) * (mFINIQUITO.PrimaAntiguedad * AntigIndem)
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * (AntigIndem)
                    End If
                End If
                '-----------------------------------------------
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the punctuality award (concept 40B) from a captured Cap1 amount and makes it fully
    ''' taxable. The Total is added to PGR1 whether or not it was captured, so an uncaptured 40B
    ''' contributes whatever value it already held.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim SalMinimo As Double
            '-----------------------------------------------
            If CONCEPTOS.Item("40B").Capturado = True Then
                CONCEPTOS.Item("40B").Total = CONCEPTOS.Item("40B").Cap1
            End If
            '-----------------------------------------------
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("40B").Total
            CONCEPTOS.Item("40B").Exento = 0
            CONCEPTOS.Item("40B").Gravado = CONCEPTOS.Item("40B").Total - CONCEPTOS.Item("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 41A from a captured Cap2 amount, or from Cap1 when Cap2 is 0, and copies that
    ''' amount into concept 53E. As with 40B, the Total is added to PGR1 and treated as fully
    ''' taxable on every call, captured or not.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '-----------------------------------------------
            If CONCEPTOS.Item("41A").Capturado = True Then
                If CONCEPTOS.Item("41A").Cap2 <> 0 Then
                    CONCEPTOS.Item("41A").Total = CONCEPTOS.Item("41A").Cap2
                Else
                    CONCEPTOS.Item("41A").Total = CONCEPTOS.Item("41A").Cap1
                End If
                '---------
                CONCEPTOS.Item("53E").Total = CONCEPTOS.Item("41A").Total
            End If
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("41A").Total
            CONCEPTOS.Item("41A").Exento = 0
            CONCEPTOS.Item("41A").Gravado = CONCEPTOS.Item("41A").Total - CONCEPTOS.Item("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 41C to captured days times the daily wage, and also overwrites concept 40B with
    ''' the same amount as fully taxable. In the pipeline this runs after
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so PGR1 already holds 40B's earlier amount and here gains
    ''' 41C's. The rewritten 40B is not added to PGR1 again.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '-----------------------------------------------
            If CONCEPTOS.Item("41C").Capturado = True Then
                ' Example: 2 days at 400 give 800 for both 41C and 40B.
                CONCEPTOS.Item("41C").Total = CONCEPTOS.Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                CONCEPTOS.Item("40B").Total = CONCEPTOS.Item("41C").Total
                CONCEPTOS.Item("40B").Exento = 0
                CONCEPTOS.Item("40B").Gravado = CONCEPTOS.Item("40B").Total - CONCEPTOS.Item("40B").Exento
            End If
            '-----------------------------------------------
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("41C").Total
            CONCEPTOS.Item("41C").Exento = 0
            CONCEPTOS.Item("41C").Gravado = CONCEPTOS.Item("41C").Total - CONCEPTOS.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Settles the employee's savings fund (concept 44) as fully exempt and sets EX44 to that
    ''' exempt amount, replacing any earlier value. When captured, the amount is the first nonzero
    ''' of Cap1, Cap2 and Cap3. Otherwise it is the 54 balance, when present, plus concept 42's
    ''' current Total; with no 54 balance, the addition builds on 44's existing values.
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds onto EX44, so this method has to run first for EX44
    ''' to end as the sum of both.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim PERIODO As CLS_PERIODO
        Dim AguinAlMeses As Double

        Try
            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            '-----------------------------------------------Buscar capturados
            If oConcepto.Capturado = True Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
                '-----------------------------------------
                oConcepto.Exento = oConcepto.Total
                mCONCEPTOS.Item("EX44").Total = oConcepto.Exento
            Else
                'Agregar saldo
                '-----------------------------------------------
                If Not mSALDOS.Item("54") Is Nothing Then
                    oConcepto.Total = mSALDOS.Item("54").Saldo
                    oConcepto.Exento = mSALDOS.Item("54").Saldo
                End If
                ' Example: a 54 balance of 5000 and a concept 42 Total of 200 give 5200, all
                ' exempt.
                oConcepto.Total += mCONCEPTOS.Item("42").Total
                oConcepto.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = oConcepto.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like p_44_LiquidacionFondoAhorroTrabajador for the employer's fund (concept 44A,
    ''' balance 54A), except that EX44 is increased rather than replaced. EX44 therefore ends as the
    ''' combined exempt amount of 44 and 44A. This method also adds concept 42's Total, the same one
    ''' p_44 adds.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim PERIODO As CLS_PERIODO
        Dim AguinAlMeses As Double

        Try
            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
            '-----------------------------------------------Buscar capturados
            If oConcepto.Capturado = True Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
                '-----------------------------------------
                oConcepto.Exento = oConcepto.Total
                mCONCEPTOS.Item("EX44").Total += oConcepto.Exento
            Else
                'Agregar saldo
                '-----------------------------------------------
                If Not mSALDOS.Item("54A") Is Nothing Then
                    oConcepto.Total = mSALDOS.Item("54A").Saldo
                    oConcepto.Exento = mSALDOS.Item("54A").Saldo
                End If
                oConcepto.Total += mCONCEPTOS.Item("42").Total
                oConcepto.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += oConcepto.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes food vouchers (concept 45) and puts the same amount into concept 49, split into
    ''' exempt and taxable parts; concept 45 itself gets no Exento or Gravado here. Voucher days are
    ''' DNOM when it is nonzero, else DVIG, plus SEPD and DPEND. A captured Cap1 amount is taken
    ''' whole and is fully exempt. Otherwise the amount is daily wage × days × a rate chosen by
    ''' worker type, exempt up to one daily base per voucher day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                     )

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS

        Dim SalMinimo As Double
        Dim SalMinimoMes As Double

        Dim DiasVales As Integer
        Dim DiasPagVales_N As Integer
        Dim DiasPagVales_C As Integer
        Dim ValesDespensaN As Double
        Dim ValesDespensaC As Double

        Dim TOPE_Exento As Double
        Dim TopeDiasDespensa As Integer

        Dim DiasSemestre As Integer

        Dim ValesDespensa As Double

        '--------------------
        Dim fInicioSemestre As Date
        Dim fFinSemestre As Date

        Dim ValeDespensa As Boolean
        '--------------------

        Dim Iniciar As Date
        Dim fecha As Date

        '--------------------
        Dim iMarcadoresVd() As DataRow
        Dim tablaInfo As DataTable
        Dim FiltroNota As String
        '--------------------

        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES

            Dim DiasAcumulados As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            DiasAcumulados += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

            ' DNOM wins whenever it is nonzero, and DVIG is used only when DNOM is 0. When both
            ' are 0, DiasVales stays 0 and only SEPD and DPEND count.
            If CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total = 0 Then
                DiasVales = CONCEPTOS.Item("DVIG").Total
            ElseIf CONCEPTOS.Item("DVIG").Total = 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                DiasVales = CONCEPTOS.Item("DNOM").Total
            ElseIf CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                DiasVales = CONCEPTOS.Item("DNOM").Total
            End If

            DiasVales = DiasVales + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total


            SalMinimo = IIf(CONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SalMinimoMes = SalMinimo * 30

            ' The ceiling divides the monthly base back to a daily base and multiplies by the
            ' voucher days. Example: a base of 100 and 15 days give 3000 / 30 × 15 = 1500.
            TOPE_Exento = (SalMinimoMes) / 30 * DiasVales
            ValesDespensa = 0
            ' Total is reset before either branch, so a rerun does not carry over the previous
            ' amount.
            CONCEPTOS.Item("45").Total = ValesDespensa

            '-----------------------------------------------Buscar monto capturado
            If CONCEPTOS.Item("45").Capturado Then

                ValesDespensa = CONCEPTOS.Item("45").Cap1
                CONCEPTOS.Item("45").Total = ValesDespensa

                '-----------------------------------------------
                CONCEPTOS.Item("49").Total = CONCEPTOS.Item("45").Total

                Dim ValesEx As Double = ValesDespensa

                '-------- S. Exento
                CONCEPTOS.Item("EX49").Total = ValesEx

                CONCEPTOS.Item("49").Exento = ValesEx
                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
            Else
                ' Worker types beginning with "S" use the ValesDespensaSp rate; all others use
                ' ValesDespensaCp.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ValesDespensaN = gPARAMS02.ValesDespensaSp
                Else
                    ValesDespensaN = gPARAMS02.ValesDespensaCp
                End If

                ' Example: a daily wage of 400, 15 days and a rate of 0.1 give 600, which is fully
                ' exempt against a 1500 ceiling. An amount of 2000 would have 1500 exempt and 500
                ' taxable in concept 49.
                ValesDespensa = TRABAJADOR.SueldoDiario * DiasVales * ValesDespensaN
                CONCEPTOS.Item("45").Total = ValesDespensa

                Dim ValesEx As Double = IIf(CONCEPTOS.Item("45").Total <= TOPE_Exento, CONCEPTOS.Item("45").Total, TOPE_Exento)

                '-----------------------------------------------
                CONCEPTOS.Item("49").Total = CONCEPTOS.Item("45").Total

                '--------------------
                CONCEPTOS.Item("EX49").Total = ValesEx

                CONCEPTOS.Item("49").Exento = ValesEx
                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
            End If
            '-----------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the voucher complement (concept 45A), which is fully taxable and added to PGR1.
    ''' Only a captured 45A produces an amount: either Cap2 as a fixed amount, or the monthly Cap1
    ''' prorated over effective days and capped at 30 daily bases rounded to a whole number. Without
    ''' capture, Total stays at the 0 set on entry but is still added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            '-----------------------------------------------
            CONCEPTOS.Item("45A").Total = 0
            '-----------------------------------------------
            TRABAJADOR.LoadKardexBasico()
            Dim DiasEfectivos As Double
            Dim DiasNomina As Double
            Dim DiasPagVd_M As Double
            ' Days in the month that contains the period's start date; this is the divisor for
            ' workers whose CategoriaFactor is not "C".
            Dim DiasMes As Double = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            '----------------------------------------------- Vales Proyectados
            DiasEfectivos = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
            ' Effective days are DVIG + DVAC + SEPD + DPEND, less DAUS, plus DIASO, all from the
            ' current settlement. Example: 10 + 2 + 2 + 0 − 1 + 0 = 13.
            DiasEfectivos -= CONCEPTOS.Item("DAUS").Total
            DiasEfectivos += CONCEPTOS.Item("DIASO").Total


            '-------------
            DiasNomina = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
            DiasNomina -= ANUALES.Item("DAUS").AcumuladoMensual
            DiasNomina += ANUALES.Item("DIASO").AcumuladoMensual

            '-------------
            DiasPagVd_M = DiasEfectivos + DiasNomina

            '-----------------------------------------------Revisar Tope Exento d vales para restar complemento
            Dim UMAMesExento As Double = IIf(CONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UMAMesExento = UMAMesExento * 30
            ' Example: a base of 100 makes the cap 3000.
            UMAMesExento = Math.Round(UMAMesExento)
            '-----------------------------------------------
            If CONCEPTOS.Item("45A").Capturado = True Then
                If CONCEPTOS.Item("45A").Cap2 <> 0 Then
                    CONCEPTOS.Item("45A").Total = CONCEPTOS.Item("45A").Cap2
                Else
                    ' Category "C" prorates over a fixed 30 days, and other categories over the
                    ' calendar month. Example: Cap1 of 3000 and 13 effective days give 3000 / 30 ×
                    ' 13 = 1300, or 3000 / 31 × 13 ≈ 1258.06 in a 31-day month.
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        CONCEPTOS.Item("45A").Total = ((CONCEPTOS.Item("45A").Cap1) / 30) * DiasEfectivos
                    Else
                        CONCEPTOS.Item("45A").Total = ((CONCEPTOS.Item("45A").Cap1) / DiasMes) * DiasEfectivos
                    End If
                    ' The cap applies only to the prorated amount; a Cap2 amount is taken
                    ' uncapped.
                    If CONCEPTOS.Item("45A").Total > UMAMesExento Then
                        CONCEPTOS.Item("45A").Total = UMAMesExento
                    End If
                End If
            Else

            End If
            '-----------------------------------------------
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("45A").Total
            CONCEPTOS.Item("45A").Exento = 0
            CONCEPTOS.Item("45A").Gravado = CONCEPTOS.Item("45A").Total - CONCEPTOS.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the savings box (concept 49Y). When captured, the amount is the first nonzero of
    ''' Cap1, Cap2 and Cap3, or 0 if all are zero. Otherwise it is the balance of saldo 64 when that
    ''' exists; with no balance, Total is left unchanged. No exempt split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            '-----------------------------------------------
            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '---------------------------Buscar capturado
            If oConcepto.Capturado = True Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    oConcepto.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings box interest (concept 49Z) from the first nonzero captured value; when not
    ''' captured, nothing is written.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            '-----------------------------------------------
            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '---------------------------Buscar capturado
            If oConcepto.Capturado = True Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
                '-----------------------------------------------
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
#End Region

#Region "METODOS_DEDUCCIONES"
    ''' <summary>
    ''' Forwards the settlement ISR calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC with the
    ''' same inputs and the subsidy flag. Because the method is Overridable, a subclass can replace
    ''' the whole calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            '-----------------------------------------------
            Call MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the voucher deduction (concept 53) from a captured Cap1, or else from the amount of
    ''' concept 45. It reads 45's Total, so it must run after p_45_ValesDespensa_FIN, as the
    ''' pipeline does.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '-----------------------------------------------
            If CONCEPTOS.Item("53").Capturado = True Then
                CONCEPTOS.Item("53").Total = CONCEPTOS.Item("53").Cap1
            Else
                ' A negative 45 Total is clamped so that this deduction does not go below 0.
                If CONCEPTOS.Item("45").Total < 0 Then
                    CONCEPTOS.Item("53").Total = 0
                Else
                    CONCEPTOS.Item("53").Total = CONCEPTOS.Item("45").Total
                End If
            End If
            '-----------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings fund return (concept 54B). When captured, the amount is the first
    ''' nonzero Cap value. Otherwise a 54 balance is required, and without one Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            '------------------------------------Total de acumulado del conc 54B
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim SalMinimo As Double
            '----------
            Dim SaldoFAhorroFinineto As Double

            '---Obtener acumulado anual del concepto 54B
            Dim FondoAhorroEmpleadoAnual As Double
            ' The year's accumulated 54B is read from the annual collection so it can be
            ' subtracted below.
            FondoAhorroEmpleadoAnual = mANUALES.Item("54B").AcumuladoAnual
            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '-----------------------------------------------Buscar capturados
            If oConcepto.Capturado = True Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
            Else
                '-----------------------------------------------
                If Not mSALDOS.Item("54") Is Nothing Then
                    ' The return is the 54 and 54A balances plus twice concept 42, less the annual
                    ' 54B. Example: 5000 + 5000 + 2 x 200 - 1000 = 9400. A missing 54A balance
                    ' counts as 0.
                    oConcepto.Total = mSALDOS.Item("54").Saldo + (CONCEPTOS.Item("42").Total * 2) - FondoAhorroEmpleadoAnual
                    If Not mSALDOS.Item("54A") Is Nothing Then oConcepto.Total += mSALDOS.Item("54A").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the union fee (concept 58). Total is reset to 0, then set from a captured Cap1.
    ''' When not captured and DVIG is nonzero, company rules apply: a flat
    ''' gPARAMS02.CuotaSindicalMonto, 3 percent of wages over DNOM days for company "003", or a
    ''' top-up to twice the flat amount for company "009". Any case not matched leaves 58 at 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            '-----------------------------------------------
            Dim FactorS As Double
            Dim TopeCero As Double
            '--------------------------------------------------------------------
            Dim SalMinimo As Double
            SalMinimo = IIf(CONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '--------------------------------------------------------------------

            CONCEPTOS.Item("58").Total = 0
            If CONCEPTOS.Item("58").Capturado = True Then
                CONCEPTOS.Item("58").Total = CONCEPTOS.Item("58").Cap1
            Else
                '-----------------------------
                If CONCEPTOS.Item("DVIG").Total <> 0 Then
                    ' The flat fee applies when the category is "S", the configured amount is
                    ' nonzero and the company is not 001, 002, 003, 004, 006, 009 or 012. It also
                    ' applies to company 005 on any branch other than 005. Company 005 on branch
                    ' 005 still gets the flat fee through the first condition when its category is
                    ' "S" and the amount is nonzero.
                    If (TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (TRABAJADOR.ClaveCompania.Trim <> "001" And TRABAJADOR.ClaveCompania.Trim <> "002" And TRABAJADOR.ClaveCompania.Trim <> "003" And TRABAJADOR.ClaveCompania.Trim <> "004" And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012" And TRABAJADOR.ClaveCompania.Trim <> "009")) Or (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        CONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If TRABAJADOR.ClaveCompania.Trim = "003" Then
                                ' Example: 400 a day × 0.03 × 15 DNOM days = 180.
                                CONCEPTOS.Item("58").Total = (TRABAJADOR.SueldoDiario) * 0.03 * CONCEPTOS.Item("DNOM").Total
                            End If
                            '--------------------------------
                            If TRABAJADOR.ClaveCompania.Trim = "009" And CONCEPTOS.Item("DNOM").Total > 0 Then
                                ' Example: a flat amount of 50 with 30 already withheld this month
                                ' gives 100 − 30 = 70.
                                CONCEPTOS.Item("58").Total = ((gPARAMS02.CuotaSindicalMonto) * 2) - ANUALES.Item("58").AcumuladoMensual
                            End If
                            '--------------------------------
                        End If
                    End If
                End If
                '---------------------------------------------
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies to companies "009" and "012", for category "S" workers with at least one DNOM day.
    ''' Concept 58A is set from a captured Cap1, or else tops up the month's accumulated amount to
    ''' 69. Example: 40 already this month gives 29. At 69 or more nothing is written, so 58A keeps
    ''' its existing value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '-----------------------------------------------
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.Item("DNOM").Total >= 1 Then
                    If CONCEPTOS.Item("58A").Capturado = True Then
                        CONCEPTOS.Item("58A").Total = CONCEPTOS.Item("58A").Cap1
                    Else
                        If ANUALES.Item("58A").AcumuladoMensual < 69 Then
                            CONCEPTOS.Item("58A").Total = 69 - ANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
            '-----------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the 58A routine, for concept 58B with a monthly target of 5: 2 already withheld
    ''' gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '-----------------------------------------------
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.Item("DNOM").Total >= 1 Then
                    If CONCEPTOS.Item("58B").Capturado = True Then
                        CONCEPTOS.Item("58B").Total = CONCEPTOS.Item("58B").Cap1
                    Else
                        If ANUALES.Item("58B").AcumuladoMensual < 5 Then
                            CONCEPTOS.Item("58B").Total = 5 - ANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
            '-----------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets the housing insurance deduction (concept 66) only when concept 56 has a nonzero Total;
    ''' otherwise 66 is set to 0. The pipeline calls this method only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            '-----------------------------------------------
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            '-----------------------------------------------
            If CONCEPTOS.Item("56").Total <> 0 Then
                '-----------------------------------------------
                If CONCEPTOS.Item("66").Capturado = True Then
                    If CONCEPTOS.Item("66").Cap1 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                    ElseIf CONCEPTOS.Item("66").Cap2 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap2
                    ElseIf CONCEPTOS.Item("66").Cap3 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap3
                    Else
                        ' With every Cap field zero, this assigns Cap1, which is 0.
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                    End If
                Else
                    '-----------------------------------------------
                    If ANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        ' Tops the bimonthly accumulation up to the policy amount. Example: a
                        ' policy amount of 15 with 10 already withheld in the bimester gives 5; at
                        ' or above the policy amount, the result is 0.
                        CONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit) - ANUALES.Item("66").AcumuladoBimestral
                    Else
                        CONCEPTOS.Item("66").Total = 0
                    End If
                End If
                ' Exit Function inside the Try returns here. The Else branch sets 66 to 0 when
                ' there is no credit amount in 56.
                Exit Function
            Else
                CONCEPTOS.Item("66").Total = 0
            End If
        Catch ex As Exception

            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Sets the overdraft deduction (concept 99) from a captured Cap1; otherwise it is left
    ''' unchanged.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            '-----------------------------------------------
            If CONCEPTOS.Item("99").Capturado = True Then
                CONCEPTOS.Item("99").Total = CONCEPTOS.Item("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity days (DINCAP) as the number of absence rows of type "I" in a date window;
    ''' a captured Cap1 replaces the count. The method is Overridable, so a subclass can change how
    ''' days are counted.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Desde, Hasta As Integer
            Dim Filtro As String
            Dim resultados() As DataRow

            Desde = 0
            Hasta = 0

            If CONCEPTOS.Item("DINCAP").Capturado = True Then

                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
            Else

                Dim FechaInicio As Date
                Dim FechaFin As Date

                ' A setting of "A" selects the period's cut dates; any other setting uses the
                ' period's own start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicio = PERIODO.FechaCorteInicial
                    FechaFin = PERIODO.FechaCorteFinal
                Else
                    FechaInicio = PERIODO.FechaInicial
                    FechaFin = PERIODO.FechaFinal
                End If

                ' When the worker's last movement falls inside the window, counting starts from
                ' that date. Example: a window from the 1st to the 15th with a movement on the 8th
                ' counts from the 8th to the 15th.
                If TRABAJADOR.FechaUltimoMov >= FechaInicio And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                    FechaInicio = TRABAJADOR.FechaUltimoMov
                End If

                Dim ausentisMes As DataTable
                Dim iAusentisMes As Integer
                Dim drAusentisMesA() As DataRow
                Dim FiltroMesA As String

                iAusentisMes = 0
                ausentisMes = TRABAJADOR.GetAusentismos()

                If Not ausentisMes Is Nothing Then
                    ' Each matching row counts as one day, so a date recorded in two rows counts
                    ' twice.
                    FiltroMesA = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaFin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    drAusentisMesA = ausentisMes.Select(FiltroMesA)
                    iAusentisMes = drAusentisMesA.Length
                End If

                ' When there is no absence table, the count is 0.
                CONCEPTOS.Item("DINCAP").Total = iAusentisMes
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets unjustified absence days (DIASF) from a captured Cap1. When not captured and
    ''' PagoVigencia is "NO", it counts this worker's rows in the global gdtFALTAS, capped at 6 for
    ''' payroll type "1". With any other PagoVigencia setting, DIASF is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Faltas As Integer = 0
            If CONCEPTOS.Item("DIASF").Capturado = True Then
                CONCEPTOS.Item("DIASF").Total = CONCEPTOS.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String
                    Dim resultados() As DataRow

                    Dim FechaInicio As Date
                    Dim FechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        FechaInicio = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= FechaInicio And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        FechaInicio = TRABAJADOR.FechaUltimoMov
                    End If


                    ' Filters gdtFALTAS by worker key only, with single quotes doubled, and counts
                    ' every row found for the worker. Example: 8 rows give 6 for a type "1" worker
                    ' and 8 for other types.
                    Filtro = "(cve146='" & Replace(TRABAJADOR.Clave.Trim, "'", "''") & "')"
                    resultados = gdtFALTAS.Select(Filtro)
                    Faltas = resultados.Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Faltas > 6 Then
                        Faltas = 6
                    End If

                    CONCEPTOS.Item("DIASF").Cap1 = Faltas
                    CONCEPTOS.Item("DIASF").Total = Faltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets worked days (DVIG) net of vacation days (DVAC), floored at 0. A nonzero Cap1 or the
    ''' captured flag replaces the calculation with Cap1.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrabajados As Integer = 0
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            '-----------------------------------------------
            If CONCEPTOS.Item("DVIG").Cap1 <> 0 Or CONCEPTOS.Item("DVIG").Capturado = True Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
            Else
                ' With PagoConfianza set, a worker whose type is not "SA" in a month-end period of
                ' at least 15 days is limited to 15 days when they worked more than 15. Example:
                ' 16 worked days and 3 vacation days give 15 − 3 = 12, instead of 13 without the
                ' limit.
                If gPARAMS02.PagoConfianza Then
                    If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS.Item("DVIG").Total = 15 - CONCEPTOS.Item("DVAC").Total
                        Else
                            CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                        End If
                    Else
                        CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                    End If
                Else
                    CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                End If
            End If

            ' Subtracting DVAC can go below zero, so the result is floored at 0.
            If CONCEPTOS.Item("DVIG").Total < 0 Then
                CONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows in the period's cut window for types F, I, O, P, R, S and PE, stores the
    ''' count in DAUS, and subtracts it from DVIG, flooring at 0. DVIG is reduced in place, so
    ''' calling this twice subtracts the absences twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            '----------------------------------------Revisar Faltas
            Dim ausentisMes As DataTable
            Dim iAusentisMes As Integer
            Dim drAusentisMesA() As DataRow
            Dim FiltroMesA As String

            Dim Mes As Integer = PERIODO.FechaCorteFinal.Month.ToString
            Dim Anio As Integer = PERIODO.FechaCorteFinal.Year.ToString

            Mes = Mes - 1
            If Mes <= 0 Then
                Mes = 12
                Anio = Anio - 1
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim FechaMesA As Date
            Dim FechaMesAC As Date

            FechaMesA = "23/" & Mes & "/" & Anio
            FechaMesAC = "22/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            iAusentisMes = 0
            ausentisMes = TRABAJADOR.GetAusentismos()
            If Not ausentisMes Is Nothing Then
                ' Unlike the DINCAP count, this window uses the cut dates in every case and is not
                ' moved by the last movement date.
                FiltroMesA = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                drAusentisMesA = ausentisMes.Select(FiltroMesA)
                iAusentisMes = drAusentisMesA.Length
            End If
            '--------------------------------------Contar Ausentismos del mes
            CONCEPTOS.Item("DAUS").Total = 0
            CONCEPTOS.Item("DAUS").Total = iAusentisMes
            CONCEPTOS.Item("DVIG").Total -= CONCEPTOS.Item("DAUS").Total

            If CONCEPTOS.Item("DVIG").Total < 0 Then CONCEPTOS.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes net pay (TOTA) as PERC − DEDU rounded to whole units. It stores the rounding
    ''' difference in REDO and adds REDO to DEDU, so that PERC − DEDU equals the rounded net again.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim Redondeado As Double
        Dim decNum As Double

        Try
            CONCEPTOS = mCONCEPTOS

            CONCEPTOS.Item("TOTA").Total = CONCEPTOS.Item("PERC").Total - CONCEPTOS.Item("DEDU").Total

            ' Math.Round without a mode rounds halves to the even neighbour: 1234.5 becomes 1234
            ' and 1235.5 becomes 1236.
            Redondeado = Math.Round(CONCEPTOS.Item("TOTA").Total, 0)

            decNum = CONCEPTOS.Item("TOTA").Total - Redondeado
            decNum = Math.Round(decNum, 2)


            ' Example: a net of 1234.56 rounds to 1235, REDO is −0.44, and DEDU drops by 0.44, so
            ' PERC − DEDU becomes 1235.
            CONCEPTOS.Item("REDO").Total = decNum

            CONCEPTOS.Item("TOTA").Total = Redondeado
            CONCEPTOS.Item("DEDU").Total += CONCEPTOS.Item("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the concept collection to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. In the pipeline
    ''' this happens after the indemnization concepts 32, 32A, 32B and 33 have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the complete settlement calculation over the shared concept collection in a fixed
    ''' order. Day counters come first, because the amount formulas read them. Then come the
    ''' percepciones, the indemnization exemption step, the perception totals, deductions,
    ''' provisions and the final totals. Each method defined in this class catches its own
    ''' exceptions, so a failing step shows a message and the sequence continues.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
        '------------------------
        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SALDOS As CLS_SALDOS_COLLECTION
        Dim HORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim FINIQUITO As CLS_FINIQUITO

        '------------------------
        Try

            Call c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Seventh-day counting runs only for weekly periods whose payroll type is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '----------------------------- Percepciones
            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' Percepciones start here. Each routine writes its own concept, and several add their
            ' taxable part into PGR1.
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '*******************************************************************************************
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '--------------------------
            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '---------------
            Call p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '---------
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            ' The fixed-overtime routine runs after p_10_HORAS_EXTRAS_FIN, which zeroes 10, 11 and
            ' EX10 before computing.
            Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A runs before 20B and 21 because it sets DVAC and seeds concept 21's days and
            ' captured flag, which decide how the vacation premium is computed.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The bonus ceiling subtracts the annual EX30 read from mANUALES, so the annual
            ' collection passed in determines how much exemption is left.
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs after 32, 32A, 32B and 33 have their totals, because those routines leave the
            ' exempt split to this step.
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B runs before 41C, which overwrites 40B's amount after 40B has already been added
            ' to PGR1.
            Call p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 45 must come before 45A and before d_53_VALES_DESPENSA_FIN, which copies 45's Total
            ' into the voucher deduction.
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            '-------------------------
            Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perception, exempt and taxable totals are taken after all percepciones and the
            ' adjustment; c_PERC_PERCEPCIONES_ runs again in the final totals, after the
            ' provisions.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '---------DEDUCCIONES---------
            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The subsidy flag passed to the ISR step comes from the settlement record.
            Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            Call d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit deduction runs only when DVIG is positive. The related insurance
            ' below has the same condition and additionally needs a nonzero concept 56.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            Call d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '-----------------------------------------Provisiones
            Call c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            ' Provisions are computed after all deductions and before the final totals.
            Call c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            '----------------------------------------Totales
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Final totals: deductions are summed after percepciones are re-totalled, and the
            ' closing steps follow.
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '-----------------------------------------Restar Cheque de Nomina Electronica
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            ' Reached only by an exception thrown outside a step's own handler, and any steps
            ' after the throwing call are skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class


End Namespace
