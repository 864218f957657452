' Computes each concept of a worker's calculation that is driven by a CLS_FINIQUITO, and runs the
' steps in a fixed order. Each method reads either captured input (Capturado with Cap1, Cap2 and
' Cap3) or worker, period, balance and CLS_FINIQUITO data, and writes Total into the concept entry
' that a code keys in the collection. Taxable items are also split into Exento and Gravado, and
' those parts are added into shared accumulators such as PGR1, PGR2, PGR3 and EXEN, with exempt
' ceilings set as multiples of a minimum-wage figure. ProcesarCalculoFiniquito calls the
' day-count, earnings, exemption, tax, deduction and provision steps in sequence on one
' collection, so later steps read the totals that earlier ones left. Each method shown here
' catches its own exceptions and reports them with MessageBox.Show, so a failing step leaves
' partial values behind and the sequence goes on.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Derives from CLS_IXRALIO, and ProcesarCalculoFiniquito calls every step through Me.
''' d_51_ISPT_ProyectaSUBSMen_FIN and d_51_ISPT_FINare Overridable, so a further subclass can
''' replace the tax step in that sequence without touching the order.
''' </summary>
Public Class CLS_IXRALIO_fin
    Inherits CLS_IXRALIO
    Dim OPERACION As String

    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18 from SueldoDiario and each entry's Cap1, and keeps their
    ''' exempt parts together under one ceiling when the wage is above the minimum. Like the other
    ''' Function members here, it returns nothing useful. Its results are the Total, Exento and
    ''' Gravado values it writes into the collection it is given. Exempt parts are also written to
    ''' EX10, EX17 and EX18 and are summed into EXEN at the end. Taxed parts are added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCTOH As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADOR
        Dim mPERI As CLS_PERIODO
        Dim SALAR_MINIMO As Double
        Dim DescMinimo As Integer
        Dim TopeMinimo As Double
        Try

            mCTOH = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPERI = mPERIODO
            'CALCULAR SALARIO MINIMO
            'VERIFICAR QUE LA SUMA DE LOS CONCEPTOS DE TIEMPO EXTRA, SON
            'MENORES AL TOPE MINIMO DE MINIMOS COMPARADOS DE TIEMPO EXTRA

            mCTOH.Item("10").Total = 0
            ' Only 10, 11 and EX10 are reset. When 17 or 18 is not captured, EX17 and EX18 keep
            ' whatever the collection already held, and the EXEN sums at the end still add those
            ' values.
            mCTOH.Item("11").Total = 0
            mCTOH.Item("EX10").Total = 0
            ' A Cap1 for concept 10 below 9 gives a factor of 1, and 9 or more gives 2. With a
            ' minimum of 100 the ceiling is then 500 or 1000. Blocks 17 and 18 reuse this same
            ' factor even when 10 is not captured, in which case it comes from the stored Cap1 of
            ' 10.
            DescMinimo = IIf(mCTOH.Item("10").Cap1 < 9, 1, 2)
            If mCTOH.Item("10").Capturado = True Then
                SALAR_MINIMO = GetSalarioMinimo_(mTRAB, mPERI)
                TopeMinimo = SALAR_MINIMO * 5 * DescMinimo

                ' Worked example: SueldoDiario 400 and Cap1 6 give 400 / 8 × 2 × 6 = 600.
                mCTOH.Item("10").Total = mTRAB.SueldoDiario / 8 * 2 * mCTOH.Item("10").Cap1

                ' At or below the minimum, the whole amount is exempt, no ceiling applies, and
                ' Gravado comes out as 0.
                If mTRAB.SueldoDiario <= SALAR_MINIMO Then
                    mCTOH.Item("EX10").Total = mCTOH.Item("10").Total
                    mCTOH.Item("10").Exento = mCTOH.Item("10").Total
                    mCTOH.Item("10").Gravado = mCTOH.Item("10").Total - mCTOH.Item("10").Exento
                Else
                    ' Half of the amount is the exempt candidate. With the 600 above and a ceiling
                    ' of 500, half is 300, so EX10 and Exento become 300 and the other 300 goes to
                    ' PGR1. With Cap1 24 the total is 2400 and the factor 2 gives a ceiling of
                    ' 1000. Half is then 1200, so the else branch exempts 1000 and adds 1400 to
                    ' PGR1.
                    If mCTOH.Item("10").Total / 2 <= TopeMinimo Then
                        mCTOH.Item("EX10").Total = mCTOH.Item("10").Total / 2
                        mCTOH.Item("PGR1").Total += mCTOH.Item("10").Total / 2
                        mCTOH.Item("10").Exento = mCTOH.Item("10").Total / 2
                        mCTOH.Item("10").Gravado = mCTOH.Item("10").Total - mCTOH.Item("10").Exento
                    Else
                        mCTOH.Item("EX10").Total = TopeMinimo
                        mCTOH.Item("PGR1").Total += mCTOH.Item("10").Total - TopeMinimo
                        mCTOH.Item("10").Exento = TopeMinimo
                        mCTOH.Item("10").Gravado = mCTOH.Item("10").Total - mCTOH.Item("10").Exento
                    End If
                End If
            End If

            If mCTOH.Item("11").Capturado = True Then
                ' Concept 11 uses a factor of 3 instead of 2 and is fully taxed: all of it goes to
                ' PGR1 and Exento is 0. Example: SueldoDiario 400 and Cap1 2 give 400 / 8 × 3 × 2
                ' = 300.
                mCTOH.Item("11").Total = mTRAB.SueldoDiario / 8 * 3 * mCTOH.Item("11").Cap1
                mCTOH.Item("PGR1").Total += mCTOH.Item("11").Total
                mCTOH.Item("11").Exento = 0
                mCTOH.Item("11").Gravado = mCTOH.Item("11").Total - mCTOH.Item("11").Exento
            End If

            If mCTOH.Item("17").Capturado = True Then
                ' The minimum and the ceiling are fetched again because this block can run when
                ' concept 10 was not captured, in which case the values above were never set.
                SALAR_MINIMO = GetSalarioMinimo_(mTRAB, mPERI)
                TopeMinimo = SALAR_MINIMO * 5 * DescMinimo

                ' Unlike concepts 10 and 11, this amount multiplies SueldoDiario directly, with no
                ' division by 8. The same holds for concept 18 below.
                mCTOH.Item("17").Total = mTRAB.SueldoDiario * 2 * mCTOH.Item("17").Cap1

                If mTRAB.SueldoDiario <= SALAR_MINIMO Then
                    mCTOH.Item("EX17").Total = mCTOH.Item("17").Total
                    mCTOH.Item("17").Exento = mCTOH.Item("17").Total
                    mCTOH.Item("17").Gravado = mCTOH.Item("17").Total - mCTOH.Item("17").Exento
                Else
                    ' The ceiling is shared, so whatever EX10 already used counts against it.
                    ' Example: a ceiling of 500, EX10 of 300 and a concept 17 total of 600 give a
                    ' half of 300. Since 300 + 300 exceeds 500, EX17 becomes 200 and 400 goes to
                    ' PGR1.
                    If mCTOH.Item("17").Total / 2 + mCTOH.Item("EX10").Total <= TopeMinimo Then
                        mCTOH.Item("EX17").Total = mCTOH.Item("17").Total / 2
                        mCTOH.Item("PGR1").Total += mCTOH.Item("17").Total / 2
                        mCTOH.Item("17").Exento = mCTOH.Item("17").Total / 2
                        mCTOH.Item("17").Gravado = mCTOH.Item("17").Total - mCTOH.Item("17").Exento
                    Else
                        ' If EX10 alone already reached the ceiling, this leaves 0 exempt and the
                        ' whole of concept 17 goes to PGR1.
                        mCTOH.Item("EX17").Total = TopeMinimo - mCTOH.Item("EX10").Total
                        mCTOH.Item("PGR1").Total += mCTOH.Item("17").Total - mCTOH.Item("EX17").Total
                        mCTOH.Item("17").Exento = TopeMinimo - mCTOH.Item("EX10").Total
                        mCTOH.Item("17").Gravado = mCTOH.Item("17").Total - mCTOH.Item("17").Exento
                    End If
                End If
            End If

            If mCTOH.Item("18").Capturado = True Then
                SALAR_MINIMO = GetSalarioMinimo_(mTRAB, mPERI)
                TopeMinimo = SALAR_MINIMO * 5 * DescMinimo

                mCTOH.Item("18").Total = mTRAB.SueldoDiario * 2 * mCTOH.Item("18").Cap1

                If mTRAB.SueldoDiario <= SALAR_MINIMO Then
                    mCTOH.Item("EX18").Total = mCTOH.Item("18").Total
                    mCTOH.Item("18").Exento = mCTOH.Item("18").Total
                    mCTOH.Item("18").Gravado = mCTOH.Item("18").Total - mCTOH.Item("18").Exento
                Else
                    ' Concept 18 is checked against what EX10 and EX17 have left of the same
                    ' ceiling. On the above-minimum path, the three exempt parts together stay
                    ' within TopeMinimo.
                    If mCTOH.Item("18").Total / 2 + mCTOH.Item("EX10").Total + mCTOH.Item("EX17").Total <= TopeMinimo Then
                        mCTOH.Item("EX18").Total = mCTOH.Item("18").Total / 2
                        mCTOH.Item("PGR1").Total += mCTOH.Item("18").Total / 2
                        mCTOH.Item("18").Exento = mCTOH.Item("18").Total / 2
                        mCTOH.Item("18").Gravado = mCTOH.Item("18").Total - mCTOH.Item("18").Exento
                    Else
                        mCTOH.Item("EX18").Total = TopeMinimo - mCTOH.Item("EX10").Total - mCTOH.Item("EX17").Total
                        mCTOH.Item("PGR1").Total += mCTOH.Item("18").Total - mCTOH.Item("EX18").Total
                        mCTOH.Item("18").Exento = TopeMinimo - mCTOH.Item("EX10").Total - mCTOH.Item("EX17").Total
                        mCTOH.Item("18").Gravado = mCTOH.Item("18").Total - mCTOH.Item("18").Exento
                    End If
                End If
            End If

            ' EXEN is added to rather than set, so any value already in it is kept.
            ' p_45_ValesDespensa_FIN later adds to it in the same way.
            mCTOH.Item("EXEN").Total += mCTOH.Item("EX10").Total
            mCTOH.Item("EXEN").Total += mCTOH.Item("EX17").Total
            mCTOH.Item("EXEN").Total += mCTOH.Item("EX18").Total

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the days (Cap1) and the amount of concept 20A in one of three ways. Captured input is
    ''' used as given. Otherwise the vacation balance is taken plus a share accrued since the last
    ''' anniversary. For ClaveFiniquito F09, a days figure is looked up by whole years of service
    ''' instead. Whichever path runs, Cap1 then feeds DVAC, and it also feeds the Cap1 of concept 21
    ''' when that concept has no input, which p_21_PRIMA_VACACIONAL_FIN_ reads next.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim ANNO_INT As Integer
        Dim mCTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc
        Dim VacDerecho As Double
        Dim DiasVacDerecho As Double
        Dim VacAnual As Double
        Dim Proporcional As Double
        Dim PrimaProp As Double
        Dim FecIngCalc As Date
        Dim NO_DIAS_DIF As Integer
        Dim DT_FCO As DataTable
        Dim dr As DataRow

        Try

            mCTOS = mCONCEPTOS
            mTRAB = mTRABAJADOR
            '================================================================================================================================================
            '  Vacaciones proporcionales por desvinculacion
            '================================================================================================================================================
            If mCTOS.Item("20A").Capturado = True Then
                If mCTOS.Item("20A").Cap1 <> 0 Then
                    ' For captured input, Cap1 is a number of days priced at SueldoDiario. Cap2 is
                    ' taken as a finished amount only when Cap1 is 0.
                    mCTOS.Item("20A").Total = mCTOS.Item("20A").Cap1 * mTRAB.SueldoDiario
                ElseIf mCTOS.Item("20A").Cap2 <> 0 Then
                    mCTOS.Item("20A").Total = mCTOS.Item("20A").Cap2
                Else
                    mCTOS.Item("20A").Total = 0
                End If
                ' The captured path and the accrued path add 20A to PGR1 in full. The F09 path
                ' below sets Gravado but adds nothing to PGR1.
                mCTOS.Item("PGR1").Total += mCTOS.Item("20A").Total
                mCTOS.Item("20A").Exento = 0
                mCTOS.Item("20A").Gravado = mCTOS.Item("20A").Total - mCTOS.Item("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    DiasVacDerecho = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRAB.Clave.Trim)
                    ' fnUltimoAniversario supplies the start of the accrual span. If FechaBaja
                    ' falls before that date, the start steps back one year so that the count
                    ' below runs forward to the leaving date.
                    FecIngCalc = fnUltimoAniversario(mTRAB.FechaIngreso)
                    If mTRAB.FechaBaja < FecIngCalc Then
                        FecIngCalc = DateAdd(DateInterval.Year, -1, FecIngCalc)
                    End If
                    ' The +1 counts both ends, so a DateDiff of 182 days becomes 183.
                    NO_DIAS_DIF = DateDiff(DateInterval.Day, _
                                            FecIngCalc, _
                                            mTRAB.FechaBaja) + 1
                    ' Worked example: PrestacionVacaciones 12 accrues 12 / 365 days per day of the
                    ' span. Over 183 days that is 6.02 days, plus a balance of 2 gives 8.02 days.
                    ' At SueldoDiario 300 the amount is about 2405.
                    VacAnual = mTRAB.PrestacionVacaciones / 365
                    VacDerecho = DiasVacDerecho
                    VacDerecho += VacAnual * NO_DIAS_DIF
                    Proporcional = (VacDerecho) * mTRAB.SueldoDiario
                    PrimaProp = (Proporcional + mCTOS.Item("20A").Total) * (mTRAB.PrestacionPrimaVacacional / 100)
                    ' Cap1 keeps the fractional days, so DVAC and concept 21 below see exactly the
                    ' figure that was priced.
                    mCTOS.Item("20A").Cap1 = VacDerecho
                    mCTOS.Item("20A").Total = Proporcional
                    mCTOS.Item("PGR1").Total += Proporcional
                    mCTOS.Item("20A").Exento = 0
                    mCTOS.Item("20A").Gravado = mCTOS.Item("20A").Total - mCTOS.Item("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' Service length is counted in days between the FechaIngreso and FechaBaja
                        ' of the CLS_FINIQUITO, not of the worker, with both ends included.
                        ANNO_INT = DateDiff(DateInterval.Day, _
                                            mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division drops the fraction, so 548 days gives 1.501 and
                        ' becomes 1 year, and 500 days gives 1.37 and becomes 1. The truncate on
                        ' the next line then only sees a whole number.
                        ANNO_INT = ANNO_INT \ 365

                        ANNO_INT = Convert.ToInt32(Decimal.Truncate(ANNO_INT))
                        ' Less than a full year still looks up row 1. For example, 200 days gives
                        ' 0 and is raised to 1, while 400 days also gives 1.
                        ANNO_INT = IIf(ANNO_INT <= 0, 1, ANNO_INT)
                        VacDerecho = 0
                        ' VACACIONES_DIF is read from the first row of the lookup. A Nothing table
                        ' leaves 0 days, and a DBNull column also yields 0. Option Strict Off lets
                        ' the Object that IIf returns convert implicitly to Double.
                        DT_FCO = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ANNO_INT)
                        If DT_FCO IsNot Nothing Then
                            dr = DT_FCO.Rows(0)
                            VacDerecho = IIf(Not IsDBNull(dr("VACACIONES_DIF")), dr("VACACIONES_DIF"), 0)
                        End If
                        mCTOS.Item("20A").Cap1 = VacDerecho
                        mCTOS.Item("20A").Total = VacDerecho * mTRAB.SueldoDiario
                        mCTOS.Item("20A").Exento = 0
                        mCTOS.Item("20A").Gravado = mCTOS.Item("20A").Total - mCTOS.Item("20A").Exento
                    End If
                End If
            End If
            '  Para la proyeccion de Vacaciones del mes
            mCTOS.Item("DVAC").Total = mCTOS.Item("20A").Cap1
            ' Only an untouched concept 21 is seeded, meaning one whose Cap1 is 0 and which is not
            ' captured. Marking it captured makes p_21_PRIMA_VACACIONAL_FIN_ take its captured
            ' branch, so that call has to come after this one, as it does in
            ' ProcesarCalculoFiniquito.
            If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                mCONCEPTOS.Item("21").Cap1 = mCTOS.Item("20A").Cap1
                mCONCEPTOS.Item("21").Capturado = True
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses between the two concept 21 calculations according to Capturado. After
    ''' p_20A_VacacionesProporcion has run without error, concept 21 is captured in every case, so
    ''' the captured calculation is the one that runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCTO As CLS_COLLECTION_CONCEPTOS
        Dim mCTOANUAL As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPERI As CLS_PERIODO

        Try
            mCTO = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPERI = mPERIODO
            mCTOANUAL = mCONCEPTOSANUALES

            If mCTO.Item("21").Capturado = True Then
                ' Cap2 is overwritten with f_pvaca on each call, so any Cap2 typed for concept 21
                ' is replaced before the captured calculation reads it.
                mCTO.Item("21").Cap2 = mTRAB.f_pvaca
                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRAB, mPERI, mCTO, mCTOANUAL)
            Else
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPERI, mCTO, mCTOANUAL)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 30 from captured input, from days counted since the start of the leaving year
    ''' less absences, or for F09 from a table looked up by whole years. It then splits the result
    ''' against a yearly exempt ceiling. The exempt part goes to EX30 and the taxed part is added to
    ''' PGR2. The split runs on every path, including captured input.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCTO As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADOR
        Dim mPERI As CLS_PERIODO
        Dim NO_DIAS As Integer
        Dim NO_DIAS_AGUI As Double
        Dim NO_MESES_AGUI As Integer
        Dim LIMITE As Double
        Dim FECHA_CALCULO As Date
        Dim AUSENTISMOS As DataTable
        Dim SQL As String
        Dim drAUS() As DataRow
        Dim NO_REGS As Integer
        Dim AguinaldoAnual As Double
        Dim DT_FCO As DataTable
        Dim dr As DataRow
        Dim ANNO_INT As Integer
        Dim DiasPagados As Integer


        Try
            mCTO = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPERI = mPERIODO
            ' Captured input here is an amount in Cap1 or Cap2, not a number of days. Cap1 wins
            ' when both are set.
            If mCTO.Item("30").Capturado = True Then
                If mCTO.Item("30").Cap1 <> 0 Then
                    mCTO.Item("30").Total = mCTO.Item("30").Cap1
                ElseIf mCTO.Item("30").Cap2 <> 0 Then
                    mCTO.Item("30").Total = mCTO.Item("30").Cap2
                Else
                    mCTO.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' Counting starts on 1 January of the leaving year, or on the hire date
                    ' if that is later.
                    FECHA_CALCULO = New Date(mTRAB.FechaBaja.Year, 1, 1)
                    If mTRAB.FechaIngreso >= FECHA_CALCULO Then
                        FECHA_CALCULO = mTRAB.FechaIngreso
                    End If
                    ' Absences are counted with DataTable.Select. The dates inside # in the filter
                    ' are read in the invariant month/day/year form whatever the machine culture.
                    ' If the table is Nothing, NO_REGS stays 0 and no days are subtracted.
                    AUSENTISMOS = mTRAB.GetAusentismos()
                    If AUSENTISMOS IsNot Nothing Then
                        SQL = "(fecha_ausentismo>=#" & Format(FECHA_CALCULO, "MM/dd/yyyy") & "#) AND " & _
                              "(fecha_ausentismo<=#" & Format(mTRAB.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                              "(tipo_ausentismo IN ('F','P','X','S'))"
                        drAUS = AUSENTISMOS.Select(SQL)
                        NO_REGS = drAUS.Length
                    End If
                    ' This count does not yet include the +1. One day is subtracted for each
                    ' matching row of type F, P, X or S in the range, and the +1 below counts both
                    ' ends.
                    NO_DIAS = DateDiff(DateInterval.Day, _
                                       FECHA_CALCULO, _
                                       mTRAB.FechaBaja)
                    NO_DIAS = NO_DIAS - NO_REGS
                    ' A leaving date before the start date gives 0 days rather than a negative
                    ' count.
                    If mTRAB.FechaBaja >= FECHA_CALCULO Then
                        NO_DIAS = NO_DIAS + 1
                    Else
                        NO_DIAS = 0
                    End If
                    ' Worked example: a start of 1 January and a leaving date of 30 June give a
                    ' DateDiff of 180. With 5 absences that becomes 176 days. PrestacionAguinaldo
                    ' 15 then gives 15 / 365 × 176 = 7.23 days, and at SueldoDiario 300 the amount
                    ' is about 2169.86.
                    NO_DIAS_AGUI = mTRAB.PrestacionAguinaldo / 365
                    NO_MESES_AGUI = NO_DIAS
                    AguinaldoAnual = (NO_DIAS_AGUI * NO_MESES_AGUI) * mTRAB.SueldoDiario
                    mCTO.Item("30").Cap1 = NO_DIAS_AGUI * NO_MESES_AGUI
                    mCTO.Item("30").Total = AguinaldoAnual
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' Uses the same whole-year lookup as p_20A_VacacionesProporcion, but reads
                        ' AGUINALDO_DIF. DiasPagados is an Integer, so the value read is turned
                        ' into whole days before it is priced.
                        ANNO_INT = DateDiff(DateInterval.Day, _
                                            mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' This has the same integer division as the vacation branch, so 548 days
                        ' becomes 1 year.
                        ANNO_INT = ANNO_INT \ 365

                        ANNO_INT = Convert.ToInt32(Decimal.Truncate(ANNO_INT))
                        ANNO_INT = IIf(ANNO_INT <= 0, 1, ANNO_INT)
                        DiasPagados = 0
                        DT_FCO = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ANNO_INT)
                        If DT_FCO IsNot Nothing Then
                            dr = DT_FCO.Rows(0)
                            DiasPagados = IIf(Not IsDBNull(dr("AGUINALDO_DIF")), dr("AGUINALDO_DIF"), 0)
                        End If
                        mCTO.Item("30").Cap1 = DiasPagados
                        mCTO.Item("30").Total = DiasPagados * mTRAB.SueldoDiario
                    End If
                End If
            End If
            '***********************************************************************************************************************************************************
            '  Deduccion de aguinaldo exento
            LIMITE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ' The exempt ceiling is 30 minimums less what EX30 has already exempted this year,
            ' floored at 0. Example: a minimum of 100 gives 3000, and 1000 already exempt leaves
            ' 2000. A total of 2500 then gives EX30 of 2000 and adds 500 to PGR2.
            LIMITE = LIMITE - mANUALES.Item("EX30").AcumuladoAnual
            LIMITE = IIf(LIMITE < 0, 0, LIMITE)
            ' The taxed remainder goes to PGR2, not PGR1. In the else branch, the amount added to
            ' PGR2 is 0.
            If mCTO.Item("30").Total > LIMITE Then
                mCTO.Item("EX30").Total = LIMITE
                mCTO.Item("PGR2").Total += (mCTO.Item("30").Total - mCTO.Item("EX30").Total)
                mCTO.Item("30").Exento = LIMITE
                mCTO.Item("30").Gravado = mCTO.Item("30").Total - mCTO.Item("30").Exento
            Else
                mCTO.Item("EX30").Total = mCTO.Item("30").Total
                mCTO.Item("PGR2").Total += (mCTO.Item("30").Total - mCTO.Item("EX30").Total)
                mCTO.Item("30").Exento = mCTO.Item("30").Total
                mCTO.Item("30").Gravado = mCTO.Item("30").Total - mCTO.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 32 from captured input, or else from the first non-zero of the CLS_FINIQUITO
    ''' fields AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias. Cap1 is
    ''' written as the number of days. For ClaveFiniquito F05, the daily rate is the entry's own
    ''' Cap3 instead of SueldoDiario. No exempt split and no PGR accumulator is touched here,
    ''' because c_EXENTOS_INDEMNIZACION_ later sets Exento and Gravado.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCTO As CLS_CONCEPTO
        Try
            mCTO = mCONCEPTOS("32")
            ' For captured input, Cap1 is days priced at SueldoDiario, while Cap2 or Cap3 is used
            ' as the amount itself. For F05 this branch is skipped even when the concept is
            ' captured.
            If mCTO.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mCTO.Cap1 <> 0 Then
                    mCTO.Total = mCTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCTO.Cap2 <> 0 Then
                    mCTO.Total = mCTO.Cap2
                ElseIf mCTO.Cap3 <> 0 Then
                    mCTO.Total = mCTO.Cap3
                Else
                    mCTO.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Example: IndemnizacionMeses 3 gives Cap1 of 90 days and, at SueldoDiario
                    ' 300, a Total of 27000. An AntiguedadMonto of 9000 at the same rate gives
                    ' Cap1 of 30. If all four fields are 0, Cap1 and Total keep their previous
                    ' values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mCTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCTO.Cap1 = mFINIQUITO.AntiguedadDias
                        mCTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' For F05, Cap3 serves as the daily rate. It is read from the stored entry
                    ' whether or not the concept was captured.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCTO.Cap1 = mFINIQUITO.AntiguedadMonto / mCTO.Cap3
                        mCTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mCTO.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCTO.Total = mFINIQUITO.IndeminizacionDias * mCTO.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCTO.Cap1 = mFINIQUITO.AntiguedadDias
                        mCTO.Total = mFINIQUITO.AntiguedadDias * mCTO.Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 32A and adds all of it to PGR3 with Exento 0. c_EXENTOS_INDEMNIZACION_ later
    ''' rewrites Exento and Gravado but leaves PGR3 as this method set it.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCTOS As CLS_COLLECTION_CONCEPTOS
        Dim SALARIO_MINIMO As Double
        Dim CP32A As CLS_CONCEPTO
        Try

            mCTOS = mCONCEPTOS
            SALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS.Item("32A").Capturado = True Then
                ' For captured input, Cap1 and Cap2 are both amounts here, not days.
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else
                'Se pagan todos los 20 días del año
                mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                ' The /365 and ×365 cancel, so the Cap1 set just above is AntiguedadDias ×
                ' Antiguedad. Example: 20 days and 4.5 years give 90 days, and at SueldoDiario 300
                ' this Total is 27000.
                mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
            End If
            ' PGR3 is added to, so calling this twice on the same collection adds concept 32A
            ' twice.
            CP32A = mCTOS.Item("PGR3")
            CP32A.Total += mCTOS.Item("32A").Total
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only captured input sets concept 32B. Otherwise its Total stays as the collection held it,
    ''' and that value is still added in full to PGR2 with Exento 0.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCTOS As CLS_COLLECTION_CONCEPTOS
        Try
            mCTOS = mCONCEPTOS
            Dim CP33 As CLS_CONCEPTO
            '================================================================================================================================================
            If mCONCEPTOS.Item("32B").Capturado = True Then
                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                Else
                    mCONCEPTOS.Item("32B").Total = 0
                End If
            End If
            CP33 = mCTOS.Item("PGR2")
            CP33.Total += mCTOS.Item("32B").Total
            mCONCEPTOS.Item("32B").Exento = 0
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 33 with the daily base limited to twice the minimum. Captured Cap1 is a number
    ''' of days, captured Cap2 is an amount, and otherwise PrimaAntiguedad days per year are
    ''' multiplied by Antiguedad. Exento and Gravado are left for c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim SALARIO_MINIMO As Double
        Try

            SALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            '================================================================================================================================================
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then

                    ' Strictly above twice the minimum, the base becomes 2 × minimum. At exactly
                    ' twice the minimum SueldoDiario is used, which is the same value. Example: a
                    ' minimum of 100, SueldoDiario 350 and Cap1 60 give 60 × 200 = 12000.
                    If mTRABAJADOR.SueldoDiario > SALARIO_MINIMO * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SALARIO_MINIMO * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' When not captured, Cap1 records PrimaAntiguedad and Total also multiplies by
                ' Antiguedad. Example: a base of 200, PrimaAntiguedad 12 and Antiguedad 5 give 200
                ' × 12 × 5 = 12000.
                If mTRABAJADOR.SueldoDiario > SALARIO_MINIMO * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (SALARIO_MINIMO * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 44 as fully exempt and assigns EX44. p_44A_LiquidacionFondoAhorroEmpresa then
    ''' adds to EX44, so this method must run first. When not captured, it takes balance 54 plus the
    ''' current Total of concept 42, so p_42_FondoAhorro has to run before it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCTOP As CLS_CONCEPTO
        Try
            mCTOP = mCONCEPTOS.Item("44")
            '================================================================================================================================================
            If mCTOP.Capturado Then
                ' For captured input, the first non-zero of Cap1, Cap2 and Cap3 is the amount, and
                ' all of it is exempt.
                If mCTOP.Cap1 <> 0 Then
                    mCTOP.Total = mCTOP.Cap1
                ElseIf mCTOP.Cap2 <> 0 Then
                    mCTOP.Total = mCTOP.Cap2
                ElseIf mCTOP.Cap3 <> 0 Then
                    mCTOP.Total = mCTOP.Cap3
                Else
                    mCTOP.Total = 0
                End If
                mCTOP.Exento = mCTOP.Total
                mCONCEPTOS.Item("EX44").Total = mCTOP.Exento
            Else
                ' With no balance 54, Total and Exento keep their previous values and only concept
                ' 42 is added to them.
                If mSALDOS.Item("54") IsNot Nothing Then
                    mCTOP.Total = mSALDOS.Item("54").Saldo
                    mCTOP.Exento = mSALDOS.Item("54").Saldo
                End If
                mCTOP.Total += mCONCEPTOS.Item("42").Total
                mCTOP.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = mCTOP.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rules as p_44_LiquidacionFondoAhorroTrabajador, using balance 54A. When
    ''' neither concept is captured, both methods add the Total of concept 42, so 42 is counted once
    ''' into 44 and once into 44A.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCTOP As CLS_CONCEPTO
        Try
            mCTOP = mCONCEPTOS.Item("44A")
            '================================================================================================================================================
            If mCTOP.Capturado Then
                If mCTOP.Cap1 <> 0 Then
                    mCTOP.Total = mCTOP.Cap1
                ElseIf mCTOP.Cap2 <> 0 Then
                    mCTOP.Total = mCTOP.Cap2
                ElseIf mCTOP.Cap3 <> 0 Then
                    mCTOP.Total = mCTOP.Cap3
                Else
                    mCTOP.Total = 0
                End If
                mCTOP.Exento = mCTOP.Total
            Else
                If mSALDOS.Item("54A") IsNot Nothing Then
                    mCTOP.Total = mSALDOS.Item("54A").Saldo
                    mCTOP.Exento = mSALDOS.Item("54A").Saldo
                End If
                mCTOP.Total += mCONCEPTOS.Item("42").Total
                mCTOP.Exento += mCONCEPTOS.Item("42").Total
            End If
            ' 44A, captured or not, adds to the EX44 that p_44 set instead of replacing it.
            mCONCEPTOS.Item("EX44").Total += mCTOP.Exento

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out concept 45 from the days the worker was current over two months, SueldoDiario and
    ''' a factor from gPARAMS02, or from captured Cap1. The amount is capped at 30 minimums and
    ''' rounded to whole units. Its exempt part goes to EX49 and EXEN, and any excess goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCTOS As CLS_COLLECTION_CONCEPTOS
        Dim mPERI As CLS_PERIODO

        Dim DiasVigentes As Double
        Dim CpAcumula As Integer
        Dim SALARIO_MINIMO As Double
        Dim SM As Double
        Dim tope As Double
        Dim exento As Double
        Try

            mPERI = mPERIODO
            mTRAB = mTRABAJADOR
            mCTOS = mCONCEPTOS

            ' Days come from the month before MesAcumula and from the current month. CInt rounds
            ' halves to the even number, so 30.5 becomes 30 and 31.5 becomes 32.
            DiasVigentes = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRAB.Clave.Trim, mPERI.Ejercicio, mPERI.MesAcumula)
            DiasVigentes = DiasVigentes + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRAB.Clave.Trim, mPERI.Ejercicio, mPERI.MesAcumula)

            CpAcumula = CInt(DiasVigentes)

            SALARIO_MINIMO = GetSalarioMinimo_(mTRAB, mPERI) '     --------------------- SALARIO MINIMO DEL AÑO

            SM = SALARIO_MINIMO * 30       '----------------- 30 DIAS DE SALARIO MINIMO

            ' The cap is 30 minimums rounded to whole units. For example, a minimum of 102.68
            ' gives 3080.4, which rounds to 3080.
            SM = Math.Round(SM, 0)


            Dim subsidio As Double

            subsidio = 0
            ' Resetting Total means that a zero amount leaves concept 45 at 0 and skips every
            ' write below, including EX49 and EXEN.
            mCTOS.Item("45").Total = 0


            ' Captured Cap1 is the amount, and it is still capped and rounded below.
            If mCTOS.Item("45").Capturado = True Then
                subsidio = mCTOS.Item("45").Cap1
            Else
                If DiasVigentes <> 0 Then
                    ' The first character of TipoTrabajador picks the factor: S uses
                    ' ValesDespensaSp and any other character uses ValesDespensaCp. Example:
                    ' SueldoDiario 300, 30 days and a factor of 0.1 give 900.
                    If Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                        tope = gPARAMS02.ValesDespensaSp
                        subsidio = mTRAB.SueldoDiario * CpAcumula * tope
                    Else
                        tope = gPARAMS02.ValesDespensaCp
                        subsidio = mTRAB.SueldoDiario * CpAcumula * tope
                    End If
                End If
            End If
            If subsidio <> 0 Then
                If subsidio > SM Then
                    subsidio = SM
                End If

                ' Rounds to whole units with halves going down, so 899.5 stays 899 and 899.51
                ' becomes 900. A negative amount has a negative fraction and is therefore
                ' truncated toward 0.
                If (subsidio - Decimal.Truncate(subsidio)) > 0.5 Then
                    subsidio = Decimal.Truncate(subsidio) + 1
                Else
                    subsidio = Decimal.Truncate(subsidio)
                End If

                mCTOS.Item("45").Total = subsidio

                ' The exempt part is the total up to SM. It is written to EX49 and added to EXEN,
                ' and the difference between the total and that part is added to PGR1.
                exento = IIf(mCTOS.Item("45").Total <= SM, _
                                        mCTOS.Item("45").Total, SM)
                mCTOS.Item("EX49").Total = exento
                mCTOS.Item("EXEN").Total += mCTOS.Item("EX49").Total
                mCTOS.Item("PGR1").Total += mCTOS.Item("45").Total - mCTOS.Item("EX49").Total
                mCTOS.Item("45").Exento = exento
                mCTOS.Item("45").Gravado = mCTOS.Item("45").Total - mCTOS.Item("45").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 49Y from captured input, with the first non-zero of Cap1, Cap2 and Cap3 as the
    ''' amount, or else from balance 64. With neither, Total is left as it was.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCTO As CLS_COLLECTION_CONCEPTOS
        Dim mC49Y As CLS_CONCEPTO
        Try
            mC49Y = mCONCEPTOS.Item("49Y")
            mCTO = mCONCEPTOS
            '================================================================================================================================================
            If mC49Y.Capturado = True Then
                If mC49Y.Cap1 <> 0 Then
                    mC49Y.Total = mC49Y.Cap1
                ElseIf mC49Y.Cap2 <> 0 Then
                    mC49Y.Total = mC49Y.Cap2
                ElseIf mC49Y.Cap3 <> 0 Then
                    mC49Y.Total = mC49Y.Cap3
                Else
                    mC49Y.Total = 0
                End If
            Else
                If mSALDOS.Item("64") IsNot Nothing Then
                    mC49Y.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only captured input sets concept 49Z. Otherwise its Total is left untouched.
    ''' ProcesarCalculoFiniquito calls this method before p_49Y_LiquidacionCajaAhorro.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCTO As CLS_COLLECTION_CONCEPTOS
        Dim mC49Z As CLS_CONCEPTO
        Try
            mC49Z = mCONCEPTOS.Item("49Z")
            mCTO = mCONCEPTOS
            '================================================================================================================================================
            If mC49Z.Capturado = True Then
                If mC49Z.Cap1 <> 0 Then
                    mC49Z.Total = mC49Z.Cap1
                ElseIf mC49Z.Cap2 <> 0 Then
                    mC49Z.Total = mC49Z.Cap2
                ElseIf mC49Z.Cap3 <> 0 Then
                    mC49Z.Total = mC49Z.Cap3
                Else
                    mC49Z.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes tax on a monthly base: this call's PGR1 plus the month's accumulated PGR1, or a
    ''' captured PGR1 on its own. The tax and the credit from the tables are each reduced by what
    ''' the month already accumulated, and the difference is placed in concept 51 or 51A.
    ''' ProcesarCalculoFiniquito calls d_51_ISPT_FIN rather than this method.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCTOS As CLS_COLLECTION_CONCEPTOS
        Dim mPERI As CLS_PERIODO
        Dim tabla_isr As CLS_TABLAS_IMPUESTOS
        Dim tabla_subsidio As CLS_TABLAS_IMPUESTOS
        Dim tabla_credito As CLS_TABLAS_IMPUESTOS
        Dim mANUAL As CLS_COLLECTION_CONCEPTOS

        Dim importe As Double
        Dim acum As Double
        Dim limite_inferior, cuota_fija, cred, x, tasa As Double
        Dim SecuenciaPer As Integer
        Try

            mTRAB = mTRABAJADOR
            mCTOS = mCONCEPTOS
            mPERI = mPERIODO
            mANUAL = mANUALES
            SecuenciaPer = mPERI.SecuenciasMes - mPERI.SecuenciaActual + 1

            If SecuenciaPer <= 0 Then SecuenciaPer = 1
            ' A captured PGR1 replaces both this call's total and the month's accumulation.
            ' Otherwise the base is this total plus the AcumuladoMensual of PGR1.
            If mCTOS.Item("PGR1").Capturado = True Then
                mCTOS.Item("PGR1").Total = mCTOS.Item("PGR1").Cap1
                acum = mCTOS.Item("PGR1").Total
            Else
                acum = mCTOS.Item("PGR1").Total + mANUAL.Item("PGR1").AcumuladoMensual
            End If

            tabla_isr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(acum)
            tabla_subsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(acum)
            tabla_credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(acum)

            If mCTOS.Item("IMP1").Capturado = True Then
                mCTOS.Item("IMP1").Total = mCTOS.Item("IMP1").Cap1
            Else
                limite_inferior = tabla_isr.LimiteInferior
                cuota_fija = tabla_isr.CuotaFija
                tasa = tabla_isr.Excedente / 100

                ' Example: a base of 10000, LimiteInferior 8000, Excedente 10 and CuotaFija 500
                ' give 2000 × 0.10 + 500 = 700. Subtracting 300 already accumulated this month
                ' leaves 400.
                x = ((acum - limite_inferior) * tasa) + cuota_fija
                mCTOS.Item("IMP1").Total = x - mANUAL.Item("IMP1").AcumuladoMensual
            End If
            If mCTOS.Item("CRED").Capturado = True Then
                mCTOS.Item("CRED").Total = mCTOS.Item("CRED").Cap1
            Else
                cred = tabla_credito.CuotaFija
                ' CRED is likewise reduced by its monthly accumulation. For example, a CuotaFija
                ' of 150 less 50 gives 100, so importe becomes 400 − 100 = 300.
                mCTOS.Item("CRED").Total = cred - mANUAL.Item("CRED").AcumuladoMensual
            End If
            importe = _
                    mCTOS.Item("IMP1").Total - mCTOS.Item("CRED").Total

            mCTOS.Item("IMP1").Total = mCTOS.Item("IMP1").Total
            mCTOS.Item("CRED").Total = mCTOS.Item("CRED").Total

            ' A positive difference goes to concept 51, and a zero or negative difference goes to
            ' 51A.
            If importe > 0 Then
                mCTOS.Item("51").Total = importe
                mCTOS.Item("51A").Total = 0
            Else
                mCTOS.Item("51").Total = 0
                mCTOS.Item("51A").Total = importe
            End If

            ' Any non-zero 51A is cleared together with 51, so without captured input a negative
            ' difference ends with both at 0.
            If mCTOS.Item("51A").Total <> 0 Then
                mCTOS.Item("51").Total = 0
                mCTOS.Item("51A").Total = 0
            End If
            ' Captured values win at the end. A captured 51 zeroes 51A, and a captured 51A, which
            ' is checked afterwards, zeroes 51 even if 51 was captured too.
            If mCTOS.Item("51").Capturado Then
                mCTOS.Item("51").Total = mCTOS.Item("51").Cap1
                mCTOS.Item("51A").Total = 0
            End If
            If mCTOS.Item("51A").Capturado Then
                mCTOS.Item("51A").Total = mCTOS.Item("51A").Cap1
                mCTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps as d_51_ISPT_ProyectaSUBSMen_FIN, but on this call's PGR1 Total
    ''' alone, with no monthly accumulation added or subtracted. ProcesarCalculoFiniquito calls it
    ''' after the percepciones, exempt and PGR1 steps and after fnAplicaSaldoSyDeducciones, so it
    ''' reads PGR1 as those steps left it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCTOS As CLS_COLLECTION_CONCEPTOS
        Dim mPERI As CLS_PERIODO
        Dim tabla_isr As CLS_TABLAS_IMPUESTOS
        Dim tabla_subsidio As CLS_TABLAS_IMPUESTOS
        Dim tabla_credito As CLS_TABLAS_IMPUESTOS


        Dim limite_inferior, cuota_fija, cred, x, tasa As Double
        Dim acum As Double
        Dim importe As Double
        Dim mANUAL As CLS_COLLECTION_CONCEPTOS
        Try
            mTRAB = mTRABAJADOR
            mCTOS = mCONCEPTOS
            mPERI = mPERIODO
            mANUAL = mANUALES

            ' Only the Total of PGR1 is read here. Unlike in the projection method, its Capturado
            ' flag and Cap1 play no part.
            acum = mCTOS.Item("PGR1").Total
            tabla_isr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(acum)
            tabla_subsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(acum)
            tabla_credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(acum)

            If mCTOS.Item("IMP1").Capturado = True Then
                mCTOS.Item("IMP1").Total = mCTOS.Item("IMP1").Cap1
            Else
                limite_inferior = tabla_isr.LimiteInferior
                cuota_fija = tabla_isr.CuotaFija
                tasa = tabla_isr.Excedente / 100

                ' Example: a PGR1 of 12000 with LimiteInferior 10000, Excedente 15 and CuotaFija
                ' 800 gives 2000 × 0.15 + 800 = 1100.
                x = ((acum - limite_inferior) * tasa) + cuota_fija
                mCTOS.Item("IMP1").Total = x
            End If

            If mCTOS.Item("CRED").Capturado = True Then
                mCTOS.Item("CRED").Total = mCTOS.Item("CRED").Cap1
            Else
                cred = tabla_credito.CuotaFija
                mCTOS.Item("CRED").Total = cred
            End If
            importe = mCTOS.Item("IMP1").Total - mCTOS.Item("CRED").Total

            If importe > 0 Then
                mCTOS.Item("51").Total = importe
                mCTOS.Item("51A").Total = 0
            Else
                mCTOS.Item("51").Total = 0
                mCTOS.Item("51A").Total = importe
            End If

            ' As in the projection method, a negative difference clears both concepts, and
            ' captured 51 or 51A then override them in that order.
            If mCTOS.Item("51A").Total <> 0 Then
                mCTOS.Item("51").Total = 0
                mCTOS.Item("51A").Total = 0
            End If

            If mCTOS.Item("51").Capturado Then
                mCTOS.Item("51").Total = mCTOS.Item("51").Cap1
                mCTOS.Item("51A").Total = 0
            End If

            If mCTOS.Item("51A").Capturado Then
                mCTOS.Item("51A").Total = mCTOS.Item("51A").Cap1
                mCTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless captured, concept 53 copies the Total that p_45_ValesDespensa_FIN gave concept 45, so
    ''' it must run after that method, as ProcesarCalculoFiniquito arranges.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCTOS As CLS_COLLECTION_CONCEPTOS
        Try
            mCTOS = mCONCEPTOS
            If mCTOS.Item("53").Capturado Then
                mCTOS.Item("53").Total = mCTOS.Item("53").Cap1
            Else
                mCTOS.Item("53").Total = mCTOS.Item("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 54B from captured input, or else from balance 54 plus twice concept 42, less
    ''' the annual 54B already deducted, plus balance 54A. Example: a balance 54 of 5000, concept 42
    ''' of 200, annual 54B of 1200 and balance 54A of 4000 give 5000 + 400 − 1200 + 4000 = 8200.
    ''' Balance 54A is added only when balance 54 exists.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCTO As CLS_COLLECTION_CONCEPTOS
        Dim AcumuladoAnual As Double
        Dim mC54B As CLS_CONCEPTO

        Try
            AcumuladoAnual = mANUALES.Item("54B").AcumuladoAnual
            mC54B = mCONCEPTOS.Item("54B")
            mCTO = mCONCEPTOS
            '================================================================================================================================================
            If mC54B.Capturado = True Then
                If mC54B.Cap1 <> 0 Then
                    mC54B.Total = mC54B.Cap1
                ElseIf mC54B.Cap2 <> 0 Then
                    mC54B.Total = mC54B.Cap2
                ElseIf mC54B.Cap3 <> 0 Then
                    mC54B.Total = mC54B.Cap3
                Else
                    mC54B.Total = 0
                End If
            Else
                If mSALDOS.Item("54") IsNot Nothing Then
                    '   Saldo acum. + Lo depositado en el fondo obrero por la empresa (se supone
                    '   que deposita lo mismo que el trabajador) - Acumulado anual de lo descontado al trabajador
                    '   en el fondo de ahorro.
                    mC54B.Total = mSALDOS.Item("54").Saldo + (mCTO.Item("42").Total * 2) - AcumuladoAnual
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        mC54B.Total += mSALDOS.Item("54A").Saldo
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only captured input sets concept 99, taking Cap1 as the amount. Otherwise the concept is
    ''' left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCTOS As CLS_COLLECTION_CONCEPTOS
        Dim mPERI As CLS_PERIODO

        Try
            mCTOS = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPERI = mPERIODO

            If mCTOS.Item("99").Capturado Then
                mCTOS.Item("99").Total = mCTOS.Item("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVIG to worked days less DVAC, or to a captured Cap1, floored at 0. Under
    ''' gPARAMS02.PagoConfianza, a 15-day limit can apply before DVAC is subtracted. DVAC has to
    ''' hold its value already, for example the one that p_20A_VacacionesProporcion writes.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCTOS As CLS_COLLECTION_CONCEPTOS
        Dim mPERI As CLS_PERIODO
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            mPERI = mPERIODO
            mCTOS = mCONCEPTOS
            If mCTOS.Item("DVIG").Capturado Then
                mCTOS.Item("DVIG").Total = mCTOS.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    If mTRAB.TipoTrabajador.Trim <> "SA" And mPERI.IsMesFin = True Then
                        ' The 15-day limit applies only when PagoConfianza is on, TipoTrabajador
                        ' is not SA, the period is IsMesFin, the period has 15 or more Dias and
                        ' the worker has more than 15 days. Example: 20 worked days and a DVAC of
                        ' 3 give 12 here, while the other branches would give 17.
                        If mPERI.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
                            mCTOS.Item("DVIG").Total = 15 - mCTOS.Item("DVAC").Total
                        Else
                            mCTOS.Item("DVIG").Total = mTRAB.DiasTrabajados - mCTOS.Item("DVAC").Total
                        End If
                    Else
                        mCTOS.Item("DVIG").Total = mTRAB.DiasTrabajados - mCTOS.Item("DVAC").Total
                    End If
                Else
                    mCTOS.Item("DVIG").Total = mTRAB.DiasTrabajados - mCTOS.Item("DVAC").Total
                End If
            End If

            ' A DVAC larger than the day count gives a negative result, which is floored here at
            ' 0. A captured Cap1 below 0 is also raised to 0.
            If mCTOS.Item("DVIG").Total < 0 Then
                mCTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absence rows between FechaCorteInicial and FechaCorteFinal of the period with types
    ''' F, I, O, P, R, S or PE, which is a different set from the one p_30_AguinaldoProporcion
    ''' subtracts. The count is stored in DAUS and taken off DVIG, which must already be computed.
    ''' Example: a DVIG of 12 and 3 matching rows give DAUS 3 and DVIG 9, while 15 rows give a DVIG
    ''' of 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPERI As CLS_PERIODO
        Dim mAusentismos As DataTable
        Dim NO_DIAS_AUS As Integer
        Dim drs() As DataRow
        Dim SQL As String


        Try
            mTRAB = mTRABAJADOR
            mCTOS = mCONCEPTOS
            mPERI = mPERIODO

            mAusentismos = mTRAB.GetAusentismos()
            If mAusentismos IsNot Nothing Then
                SQL = "(fecha_ausentismo>=#" & Format(mPERI.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                    "(fecha_ausentismo<=#" & Format(mPERI.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                    "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                drs = mAusentismos.Select(SQL)
                ' Each matching row counts as one day. With no absence table, the count stays 0
                ' and DVIG changes only through the floor below.
                NO_DIAS_AUS = drs.Length
            End If
            mCTOS.Item("DAUS").Total = 0
            mCTOS.Item("DAUS").Total = NO_DIAS_AUS
            mCTOS.Item("DVIG").Total -= mCTOS.Item("DAUS").Total
            If mCTOS.Item("DVIG").Total < 0 Then
                mCTOS.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net of PERC minus DEDU to whole units and moves the rounding residue into REDO
    ''' and DEDU, so that PERC − DEDU still matches TOTA to two decimals afterwards.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCTOS As CLS_COLLECTION_CONCEPTOS
        Dim DECIMAL_QNA As Double
        Dim QNA As Double

        Try
            mCTOS = mCONCEPTOS

            mCTOS.Item("TOTA").Total = mCTOS.Item("PERC").Total - mCTOS.Item("DEDU").Total
            ' Math.Round with no mode rounds halves to even, so 8000.5 becomes 8000 and 8001.5
            ' becomes 8002. Example: PERC 10000.37 and DEDU 2000 give TOTA 8000, REDO 0.37 and
            ' DEDU 2000.37. A net of 8000.62 gives TOTA 8001 and REDO −0.38, which lowers DEDU.
            QNA = Math.Round(mCTOS.Item("TOTA").Total, 0)
            DECIMAL_QNA = mCTOS.Item("TOTA").Total - QNA
            DECIMAL_QNA = Math.Round(DECIMAL_QNA, 2)
            mCTOS.Item("REDO").Total = DECIMAL_QNA
            mCTOS.Item("TOTA").Total = QNA
            mCTOS.Item("DEDU").Total += mCTOS.Item("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits concepts 32, 32A and 33 against a single exempt limit of 90 minimums per year of
    ''' service, used up in that order. The results are written to EX32, EX32A and EX33 and to each
    ''' concept's Exento and Gravado. It must run after all three amounts are final.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim NO_ANIOS As Integer
        Dim SALARIO_MINIMO As Double
        Dim LIMITE As Double
        Dim TOTAL_32 As Double
        Dim TOTAL_32A As Double
        Dim TOTAL_33 As Double
        Dim Suma As Double
        Dim EXENTO_32 As Double
        Dim EXENTO_32A As Double
        Dim EXENTO_33 As Double


        Try
            ' Years are rounded half to even, so 2.5 years count as 2 and 3.5 as 4. Under half a
            ' year gives 0 years and a limit of 0, so every amount is taxed.
            NO_ANIOS = Math.Round(mTRABAJADOR.Antiguedad, 0)
            ' The limit uses gPARAMS02.SalarioMinimoDf, not the GetSalarioMinimo_ figure that the
            ' other methods here use.
            SALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            LIMITE = SALARIO_MINIMO * 90 * NO_ANIOS
            Suma = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            TOTAL_32 = mCONCEPTOS.Item("32").Total
            TOTAL_32A = mCONCEPTOS.Item("32A").Total
            TOTAL_33 = mCONCEPTOS.Item("33").Total
            EXENTO_32 = 0
            EXENTO_32A = 0
            EXENTO_33 = 0
            ' A sum of 0 or less leaves all three exempt values at 0. Gravado then equals each
            ' Total.
            If Suma > 0 Then
                '   SI LA SUMA DE LAS INDEMNIZACIONES NO SUPERA EL TOPE MAXIMO, NO HAY GRAVAMEN
                If Suma <= LIMITE Then
                    EXENTO_32 = TOTAL_32
                    EXENTO_32A = TOTAL_32A
                    EXENTO_33 = TOTAL_33
                Else
                    '   DE LO CONTRARIO, SE EXENTA HASTA EL TOPE TOMANDO EL ORDEN DE LAS INDEMNIZACIONES
                    '   32 -> 32A -> 33
                    If TOTAL_32 >= LIMITE Then
                        ' Example: a minimum of 100 and 3 years give a limit of 27000. Totals of
                        ' 20000, 5000 and 6000 sum to 31000, so 32 and 32A are fully exempt and 33
                        ' gets the remaining 2000. If 32 alone reaches the limit, 32A and 33 stay
                        ' at 0 exempt.
                        EXENTO_32 = LIMITE
                    Else
                        EXENTO_32 = TOTAL_32
                        If TOTAL_32A >= LIMITE - EXENTO_32 Then
                            EXENTO_32A = LIMITE - EXENTO_32
                        Else
                            EXENTO_32A = TOTAL_32A
                            If TOTAL_33 >= LIMITE - EXENTO_32 - EXENTO_32A Then
                                EXENTO_33 = LIMITE - EXENTO_32 - EXENTO_32A
                            Else
                                EXENTO_33 = TOTAL_33
                            End If
                        End If
                    End If
                End If
            Else
                EXENTO_32 = 0
                EXENTO_32A = 0
                EXENTO_33 = 0
            End If

            ' These values overwrite the Exento of 0 that p_32A_INDEMNIZACION_20_DIAS_AÑO_ set.
            ' Concepts 32 and 33 get their only split here.
            mCONCEPTOS.Item("EX32").Total = EXENTO_32
            mCONCEPTOS.Item("EX32A").Total = EXENTO_32A
            mCONCEPTOS.Item("EX33").Total = EXENTO_33

            mCONCEPTOS.Item("32").Exento = EXENTO_32
            mCONCEPTOS.Item("32A").Exento = EXENTO_32A
            mCONCEPTOS.Item("33").Exento = EXENTO_33
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento

            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs every step on the same collections in a fixed order: day counts first, then earnings,
    ''' the indemnity exemption split, the percepciones and PGR1 totals, tax, deductions, provisions
    ''' and the final totals. Reordering breaks steps that read values left by earlier ones.
    ''' LiqPrestamos is passed only to fnAplicaSaldoSyDeducciones, and the "F" argument goes to
    ''' p_42_FondoAhorro, fnAplicaPercepciones and fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me
                .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DVAC is written again later by p_20A_VacacionesProporcion, after this point in
                ' the sequence.
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)              '---------------------- DIAS TOTALES DEL PERIODO
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A_VacacionesProporcion must precede p_21_PRIMA_VACACIONAL_FIN_, because it
                ' seeds an empty concept 21 with the vacation days and marks it captured.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_30_AguinaldoProporcion receives mANUALES because its exempt ceiling subtracts
                ' the EX30 already exempted this year.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Concepts 32, 32A and 33 all have to be set before c_EXENTOS_INDEMNIZACION_
                ' splits them against their shared limit.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_42_FondoAhorro runs before p_44 and p_44A, which both add the Total of concept
                ' 42. p_44 runs before p_44A because it assigns EX44, which p_44A then adds to.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' p_45_ValesDespensa_FIN adds its exempt part to EXEN and must precede
                ' d_53_VALES_DESPENSA_FIN, which copies its Total.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' Tax is computed only after the percepciones, exempt, PGR1 and balance steps
                ' above, so d_51_ISPT_FIN reads PGR1 as they left it.
                .d_51_ISPT_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time here so that whatever it totals is read
                ' again after the tax, deduction and provision steps above, and
                ' c_DEDU_DEDUCCIONES_ follows it.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
