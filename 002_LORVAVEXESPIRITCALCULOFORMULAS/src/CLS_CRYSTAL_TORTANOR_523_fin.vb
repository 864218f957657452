' Computes the finiquito concepts of a worker on top of CLS_CRYSTAL_TORTANOR_523. Each routine
' reads and writes entries of a shared concept collection keyed by codes such as "10", "20A" or
' "PGR1". When an entry is flagged Capturado, a routine usually takes the user-entered Cap1, Cap2
' or Cap3 values; otherwise it derives Total from the worker, the period, the finiquito record and
' the global gPARAMS02 parameters. Exempt amounts go into Exento and are mirrored into EX-prefixed
' entries, while taxable remainders are added into PGR1 or left in Gravado.
' ProcesarCalculoFiniquito runs the steps in a fixed order because later steps read totals set by
' earlier ones, and each routine here catches and shows its own exceptions so the sequence goes on
' after a failure.
Imports LORVAVEX.MINETRA.CORE
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_CRYSTAL_TORTANOR_523_fin
    Inherits CLS_CRYSTAL_TORTANOR_523

    Private OPERACION As String

#Region "CALCULO DE UN FINIQUITO 10.-"

    ''' <summary>
    ''' Splits overtime pay into exempt and taxable parts for entries 10, 17 and 18 under one shared
    ''' cap, and prices entry 11 as fully taxable. The cap is five times the chosen daily base (UMA
    ''' or minimum wage, per each entry's Exento_UMA flag), doubled when entry 10 carries nine or
    ''' more in Cap1. Entries 17 and 18 subtract the exemptions already granted to 10 (and 17) from
    ''' that cap, so the blocks must run in this order. mCONCEPTOSHrs is not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim wDOBLE As Integer
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO

                ' Only 10, 11 and EX10 are zeroed on entry. 17, 18, EX17, EX18 and PGR1 keep
                ' whatever they held, and PGR1 is only added to here, never reset.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' wDOBLE is 1 when entry 10 has less than nine in Cap1 and 2 otherwise, and the
                ' same multiplier is reused for the caps of entries 17 and 18. Example: Cap1 = 8
                ' gives 1, Cap1 = 9 gives 2.
                wDOBLE = IIf(.Item("10").Cap1 < 9, 1, 2)
                'HRS_EXTRAS_DOBLE
                If .Item("10").Capturado Then
                    ' Cap1 and Cap2 are alternatives. Cap1 alone prices hours at double the hourly
                    ' rate (daily wage over 8), and Cap2 alone is taken as the amount. When both
                    ' or neither are nonzero, Total stays at the zero set above. Example: wage
                    ' 400, Cap1 = 6 gives 400 / 8 * 2 * 6 = 600.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    Dim mVALOR_EXENTO As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mVAlOR_MAXIMO_HRS_EXT_DOBLE As Double
                    ' Example: with a daily base of 100 and wDOBLE = 1 the cap is 500; with wDOBLE
                    ' = 2 it is 1,000.
                    mVAlOR_MAXIMO_HRS_EXT_DOBLE = mVALOR_EXENTO * 5 * wDOBLE
                    ' Workers earning at most the minimum wage get the whole amount exempt and add
                    ' nothing to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum wage, half the amount is exempt when that half fits
                        ' under the cap, and the other half goes to PGR1. Example: Total 600, cap
                        ' 500: half is 300, so EX10 = 300 is exempt and 300 is added to PGR1. With
                        ' Total 1,200, half is 600 > 500, so the else branch exempts 500 and adds
                        ' 700.
                        If (.Item("10").Total / 2) <= mVAlOR_MAXIMO_HRS_EXT_DOBLE Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = mVAlOR_MAXIMO_HRS_EXT_DOBLE
                            .Item("PGR1").Total += (.Item("10").Total - mVAlOR_MAXIMO_HRS_EXT_DOBLE)
                            .Item("10").Exento = mVAlOR_MAXIMO_HRS_EXT_DOBLE
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                'HRS_EXTRAS_TRIPLE
                If .Item("11").Capturado Then
                    ' Triple hours are priced at three times the hourly rate (daily wage over 8)
                    ' and no part is exempt, so the whole amount goes to PGR1. Example: wage 400,
                    ' Cap1 = 2 gives 50 * 3 * 2 = 300. Cap2 is not consulted for this entry.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                ' Entry 17 follows the same Cap1/Cap2 rule as entry 10, but Cap1 is multiplied by
                ' a whole daily wage rather than an hourly rate.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim mVALOR_EXENTO As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mVAlOR_MAXIMO_HRS_EXT_DOBLE As Double
                    ' The cap uses entry 17's own Exento_UMA choice but the wDOBLE taken from
                    ' entry 10.
                    mVAlOR_MAXIMO_HRS_EXT_DOBLE = mVALOR_EXENTO * 5 * wDOBLE
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of 17 is exempt only if it still fits after adding EX10's
                        ' exemption, so both entries share one cap. Example: cap 500, EX10 = 300,
                        ' Total of 17 = 300: 150 + 300 = 450 fits, so 150 is exempt. If Total of
                        ' 17 were 500, then 250 + 300 = 550 exceeds the cap, and the else branch
                        ' exempts only 500 - 300 = 200 and adds the remaining 300 to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= mVAlOR_MAXIMO_HRS_EXT_DOBLE Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mVAlOR_MAXIMO_HRS_EXT_DOBLE - .Item("EX10").Total
                            ' PGR1 receives Total minus the EX17 just assigned, so EX17 has to be
                            ' set first.
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mVAlOR_MAXIMO_HRS_EXT_DOBLE - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                ' Entry 18 repeats the rules of entry 17, with EX17 joining EX10 in the amount
                ' already drawn from the shared cap.
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then

                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1

                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2

                    End If
                    Dim mVALOR_EXENTO As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mVAlOR_MAXIMO_HRS_EXT_DOBLE As Double
                    mVAlOR_MAXIMO_HRS_EXT_DOBLE = mVALOR_EXENTO * 5 * wDOBLE
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        .Item("EX18").Total = .Item("18").Total

                        .Item("18").Exento = .Item("18").Total

                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento


                    Else
                        ' EX17 is read here as the 17 block left it. When 17 was not captured, it
                        ' is read as it stood on entry, since this method does not zero it.
                        ' Example: cap 1,000, EX10 = 300, EX17 = 200, Total of 18 = 800: 400 + 500
                        ' = 900 fits, so 400 is exempt. A Total of 1,200 would give 600 + 500 =
                        ' 1,100, leaving 1,000 - 500 = 500 exempt.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= mVAlOR_MAXIMO_HRS_EXT_DOBLE Then

                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else

                            .Item("EX18").Total = mVAlOR_MAXIMO_HRS_EXT_DOBLE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mVAlOR_MAXIMO_HRS_EXT_DOBLE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' An exception stops the method at the failing line and leaves earlier assignments in
            ' place. The message is shown and Nothing is returned, so the caller's sequence
            ' continues.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
        Exit Function
    End Function

#End Region
#Region "CALCULO DE UN FINIQUITO - 19.-"

    ''' <summary>
    ''' Computes entry 19 as days times daily wage times gPARAMS02.PrimaDominical. Up to one daily
    ''' base (UMA or minimum wage) per day is exempt and mirrored into EX19, and any excess is added
    ''' to PGR1. A nonzero Cap2 is used as the day count directly; otherwise Cap1 is used, but only
    ''' after the worker passes the exclusion checks by type, department, position and rest day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const mCONCEPTO As String = "19"
            mTRABAJADOR = mTRABAJADOR
            mPERIODO = mPERIODO
            mCONCEPTOS = mCONCEPTOS

            With mCONCEPTOS
                ' The block runs when either Cap is nonzero or the entry is flagged captured. A
                ' captured entry with both Caps zero matches neither inner branch and is left
                ' untouched.
                If .Item(mCONCEPTO).Cap1 <> 0 Or .Item(mCONCEPTO).Cap2 <> 0 Or .Item(mCONCEPTO).Capturado = True Then
                    If .Item(mCONCEPTO).Cap2 <> 0 Then
                        ' Example: Cap2 = 2, wage 400 and a factor of 0.25 give 200. With a daily
                        ' base of 100 the exempt limit is 2 * 100 = 200; Total is not greater, so
                        ' all 200 is exempt and PGR1 is untouched. With wage 600, Total 300
                        ' exceeds 200, so 200 is exempt and 100 goes to PGR1.
                        .Item(mCONCEPTO).Total = .Item(mCONCEPTO).Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mVALOR_EXENTO As Double = IIf(.Item(mCONCEPTO).Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item(mCONCEPTO).Total > (mVALOR_EXENTO * .Item(mCONCEPTO).Cap2) Then
                            .Item("EX19").Total = mVALOR_EXENTO * .Item(mCONCEPTO).Cap2
                            .Item("PGR1").Total += .Item(mCONCEPTO).Total - (mVALOR_EXENTO * .Item(mCONCEPTO).Cap2)
                            .Item(mCONCEPTO).Exento = mVALOR_EXENTO * .Item(mCONCEPTO).Cap2
                            .Item(mCONCEPTO).Gravado = .Item(mCONCEPTO).Total - .Item(mCONCEPTO).Exento
                        Else
                            .Item("EX19").Total = .Item(mCONCEPTO).Total
                            .Item(mCONCEPTO).Exento = .Item(mCONCEPTO).Total
                            .Item(mCONCEPTO).Gravado = .Item(mCONCEPTO).Total - .Item(mCONCEPTO).Exento
                        End If
                    ' Cap1 is reached only when Cap2 is zero, and only this path applies the
                    ' exclusion lists.
                    ElseIf .Item(mCONCEPTO).Cap1 <> 0 Then
                        ' Only a whole entry of the configured list matches, and a blank key
                        ' never does.
                        If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            ' An excluded worker has the entry's Capturado cleared and the method
                            ' returns at once; Total, Exento and EX19 are not reset here.
                            .Item(mCONCEPTO).Capturado = False
                            Exit Function
                        End If
                        ' Same whole-entry list match as above, this time against the department
                        ' key.
                        If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item(mCONCEPTO).Capturado = False
                            Exit Function
                        End If
                        ' Same list match once more, against the position key.
                        If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            .Item(mCONCEPTO).Capturado = False
                            Exit Function
                        End If
                        ' Workers whose first or second rest day is DOMINGO after trimming are
                        ' excluded as well.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item(mCONCEPTO).Capturado = False
                            Exit Function
                        End If

                        ' Same formula and exemption split as the Cap2 path, with Cap1 as the day
                        ' count.
                        .Item(mCONCEPTO).Total = .Item(mCONCEPTO).Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mVALOR_EXENTO As Double = IIf(.Item(mCONCEPTO).Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item(mCONCEPTO).Total > (mVALOR_EXENTO * .Item(mCONCEPTO).Cap1) Then
                            .Item("EX19").Total = mVALOR_EXENTO * .Item(mCONCEPTO).Cap1
                            .Item("PGR1").Total += .Item(mCONCEPTO).Total - (mVALOR_EXENTO * .Item(mCONCEPTO).Cap1)
                            .Item(mCONCEPTO).Exento = mVALOR_EXENTO * .Item(mCONCEPTO).Cap1
                            .Item(mCONCEPTO).Gravado = .Item(mCONCEPTO).Total - .Item(mCONCEPTO).Exento
                        Else
                            .Item("EX19").Total = .Item(mCONCEPTO).Total
                            .Item(mCONCEPTO).Exento = .Item(mCONCEPTO).Total
                            .Item(mCONCEPTO).Gravado = .Item(mCONCEPTO).Total - .Item(mCONCEPTO).Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
        Exit Function
    End Function

#End Region

#Region "CALCULO DE UN FINIQUITO 20.-"

    ''' <summary>
    ''' Fills entry 20A with vacation days and their pay. It publishes the day count to DVAC and,
    ''' when entry 21 is still free, to 21's Cap1, which makes p_21_PRIMA_VACACIONAL_FIN_ take its
    ''' captured path. A captured 20A uses the entered days or amount. Otherwise, finiquito key F09
    ''' looks the days up in mFINIQUITO.FactoresDiferentes by completed years, and any other key
    ''' prorates the worker's annual vacation days from the last anniversary to FechaBaja. Exento is
    ''' zero on every path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mUltimoAniversario As Date
            Dim mDiasUnAño As Double
            Dim mVacProp As Integer
            Dim PaqueteDif As DataTable
            Dim Row As DataRow
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                If .Item("20A").Capturado Then
                    '---BASADA EN LO CAPTURADO
                    If .Item("20A").Cap1 <> 0 Then
                        ' A captured Cap1 is a day count priced at the daily wage; with Cap1 zero,
                        ' Cap2 is the amount. Cap1 is kept as entered, so DVAC below receives it,
                        ' and it is zero when Cap2 priced the entry.
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Clearing 21's Cap1 and capture flag here lets the block at the end copy
                        ' the newly computed days into it.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim mDiasVacTrab As Double = 0
                        mUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        ' If the anniversary returned falls after FechaBaja, the previous year's
                        ' anniversary is used instead, so the count starts a year earlier.
                        If mFINIQUITO.FechaBaja < mUltimoAniversario Then
                            mUltimoAniversario = DateAdd(DateInterval.Year, -1, mUltimoAniversario)
                        End If
                        ' The day count is inclusive: an anniversary on 1 March and a FechaBaja of
                        ' 1 March give 1 day.
                        mVacProp = DateDiff(DateInterval.Day, mUltimoAniversario, mFINIQUITO.FechaBaja) + 1


                        'SI le corres Vacaciones
                        Dim mFactor1 As Double
                        Dim mFactor2 As Double
                        mFactor1 = mTRABAJADOR.PrestacionVacaciones / 365
                        mFactor2 = mVacProp
                        Dim mDiasVacaProp As Double
                        mDiasVacaProp = mDiasVacTrab
                        ' mDiasVacTrab is zero, so the days are PrestacionVacaciones / 365 times
                        ' the elapsed days. Example: 12 days a year over 73 days gives 12 / 365 *
                        ' 73 = 2.4 days; at a wage of 400 that is 960.
                        mDiasVacaProp = mDiasVacaProp + (mFactor1 * mFactor2)
                        Dim mDiasXsalario As Double = (mDiasVacaProp * mTRABAJADOR.SueldoDiario)
                        Dim mPrimaVac As Double = ((mDiasXsalario + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100))
                        .Item("20A").Cap1 = mDiasVacaProp
                        .Item("20A").Total = mDiasXsalario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        ' F09 ignores the anniversary and counts from FechaIngreso to FechaBaja
                        ' inclusive.
                        Dim DiasTrabajados As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division drops the fraction, so 548 days give 1 year and 730
                        ' give 2, and Truncate has nothing left to cut. Under a full year gives 0,
                        ' which is lifted to 1 below.
                        DiasTrabajados = DiasTrabajados \ 365
                        DiasTrabajados = DiasTrabajados
                        DiasTrabajados = Decimal.Truncate(DiasTrabajados)
                        DiasTrabajados = IIf(DiasTrabajados <= 0, 1, DiasTrabajados)
                        mDiasUnAño = 0
                        ' The first row of the returned table supplies VACACIONES_DIF for that
                        ' number of years. A DBNull value or a Nothing table leaves the days at
                        ' zero, and so Total at zero.
                        PaqueteDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasTrabajados)
                        If Not PaqueteDif Is Nothing Then
                            Row = PaqueteDif.Rows(0)
                            mDiasUnAño = IIf(Not IsDBNull(Row("VACACIONES_DIF")), Row("VACACIONES_DIF"), 0)
                        End If
                        .Item("20A").Cap1 = mDiasUnAño
                        .Item("20A").Total = mDiasUnAño * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If
                ' DVAC takes 20A's day count on every path, including a captured entry.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' Entry 21 receives 20A's days only when it has no Cap3, no Cap1 and no capture
                ' flag. After the uncaptured branches above cleared it, that holds unless Cap3 is
                ' set.
                If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
        ' Returns Nothing on every path; the results live only in the concept entries.
        Return Nothing
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as entry 20B at the daily wage, fully taxable. The
    ''' balance is the captured Cap1 or, when PagaVac is SI, the first row of gdtVACACIONESSALDOS
    ''' for the worker's key, which also supplies PRESTACION and DURACION into Cap2 and Cap3.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO
                mFINIQUITO = mFINIQUITO


                '--- 20 B VACACIONES
                Dim wSaldoVac, wDuracion, wPrestacion As Integer
                Dim mListado() As DataRow
                wSaldoVac = 0
                wPrestacion = 0
                wDuracion = 0
                ' The locals are Integers, so a fractional captured Cap1 is rounded when stored
                ' here, and the rounded value is written back to Cap1 below.
                If .Item("20B").Capturado Then
                    wSaldoVac = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Apostrophes in the key are doubled so the DataTable filter string stays
                        ' valid.
                        mListado = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        If mListado.Length > 0 Then
                            wSaldoVac = mListado(0).Item("SALDO")
                            wPrestacion = mListado(0).Item("PRESTACION")
                            wDuracion = mListado(0).Item("DURACION")

                            .Item("20B").Cap1 = wSaldoVac
                            .Item("20B").Cap2 = wPrestacion
                            .Item("20B").Cap3 = wDuracion
                        End If
                    End If
                End If
                ' Cap1 to Cap3 are overwritten from the locals on every path. A captured entry
                ' therefore ends with Cap2 and Cap3 at zero. A worker without a balance row, or
                ' with PagaVac other than SI, ends with all three at zero and Total 0.
                .Item("20B").Cap1 = wSaldoVac
                .Item("20B").Cap2 = wPrestacion
                .Item("20B").Cap3 = wDuracion
                ' Example: a balance of 5 days at a wage of 400 gives Total 2,000, all of it
                ' taxable.
                .Item("20B").Total = wSaldoVac * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
        Return Nothing

    End Function

#End Region

#Region "CALCULO DE UN FINIQUITO 21.-"

    ''' <summary>
    ''' Hands entry 21 to one of two routines. The captured routine runs when 21 is flagged captured
    ''' or has a Cap3, after Cap2 is loaded from the worker's f_pvaca; the proportional routine runs
    ''' otherwise. Because p_20A_VacacionesProporcion may mark 21 captured, it has to run first.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Const mCONCEPTO As String = "21"
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO
                mCONCEPTOS = mCONCEPTOS
                mCONCEPTOSANUALES = mCONCEPTOSANUALES
                If .Item(mCONCEPTO).Capturado Or .Item(mCONCEPTO).Cap3 <> 0 Then
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "CALCULO DE UN FINIQUITO 32.-"

    ''' <summary>
    ''' Computes the aguinaldo entry 30 and its exempt part. Captured entries use Cap1 days or a
    ''' Cap2 amount. F09 takes AGUINALDO_DIF days from mFINIQUITO.FactoresDiferentes by completed
    ''' years. Other keys prorate PrestacionAguinaldo over the days from 1 January (or a later hire
    ''' date) to FechaBaja, less absences. The exemption is thirty days of UMA or minimum wage,
    ''' reduced by what EX30 already accumulated in the year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
            )
        Try
            With mCONCEPTOS
                '---BASADA EN LO CAPTURADO
                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO
                Dim wFechaIngreso As Date
                If .Item("30").Capturado Then
                    'apartir de fecha de baja
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = mTRABAJADOR.SueldoDiario * (.Item("30").Cap1)
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = (.Item("30").Cap2)
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The proportion counts from 1 January of the year of FechaBaja.
                        wFechaIngreso = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' A hire date in the same year moves the start to FechaIngreso. The
                        ' comparison is inclusive, so a hire on 1 January gives the same start
                        ' either way.
                        If mFINIQUITO.FechaIngreso >= wFechaIngreso Then
                            wFechaIngreso = mFINIQUITO.FechaIngreso
                        End If

                        Dim wAusentismos As DataTable = mTRABAJADOR.GetAusentismos()
                        Dim sql As String
                        Dim rows() As DataRow
                        Dim wFaltas As Integer
                        ' Absences of types F, P, X and S inside the window each subtract one day;
                        ' with no absence table wFaltas stays 0. Dates are written as #MM/dd/yyyy#
                        ' literals, the form DataTable filter expressions read regardless of
                        ' culture.
                        If Not wAusentismos Is Nothing Then
                            sql = "(fecha_ausentismo>=#" & Format(wFechaIngreso, "MM/dd/yyyy") & "#)" _
                                & " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" _
                                & " AND (tipo_ausentismo IN ('F','P','X','S'))"
                            rows = wAusentismos.Select(sql)
                            wFaltas = rows.Length
                        End If

                        ' Example: start 1 January and FechaBaja 31 March of a non-leap year give
                        ' 90 days; with 2 absences, 88 remain. At 15 aguinaldo days a year, Cap1 =
                        ' 15 / 365 * 88 ≈ 3.62 days, and at a wage of 400 Total ≈ 1,446.58.
                        Dim mDiasTrabajados As Integer = DateDiff(DateInterval.Day, wFechaIngreso, mFINIQUITO.FechaBaja) + 1
                        mDiasTrabajados = mDiasTrabajados - wFaltas
                        Dim DiasProp As Integer = mDiasTrabajados

                        Dim FACTOR_PROP As Double
                        FACTOR_PROP = mTRABAJADOR.PrestacionAguinaldo / 365
                        Dim mDiasXsalario As Double = (FACTOR_PROP * DiasProp * mTRABAJADOR.SueldoDiario)
                        .Item("30").Cap1 = FACTOR_PROP * DiasProp
                        .Item("30").Total = mDiasXsalario
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' As in p_20A_VacacionesProporcion, F09 counts inclusive days from
                        ' FechaIngreso and turns them into completed years, at least 1: 200 days
                        ' give 0, which is raised to 1, and 1,100 days give 3.
                        Dim DiasTrabajados As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        DiasTrabajados = DiasTrabajados \ 365
                        DiasTrabajados = DiasTrabajados
                        DiasTrabajados = Decimal.Truncate(DiasTrabajados)
                        DiasTrabajados = IIf(DiasTrabajados <= 0, 1, DiasTrabajados)
                        Dim PaqueteDif As DataTable
                        Dim Row As DataRow
                        Dim DiasAguinaldo As Integer = 0
                        ' Only the first row's AGUINALDO_DIF is read. DBNull or no table leaves
                        ' DiasAguinaldo and Total at 0, and as an Integer, DiasAguinaldo rounds a
                        ' fractional table value.
                        PaqueteDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasTrabajados)
                        If Not PaqueteDif Is Nothing Then
                            Row = PaqueteDif.Rows(0)
                            DiasAguinaldo = IIf(Not IsDBNull(Row("AGUINALDO_DIF")), Row("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = DiasAguinaldo
                        .Item("30").Total = DiasAguinaldo * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' The exemption is thirty daily bases less the annual EX30 accumulated in
                ' mANUALES, floored at zero. Example: a base of 100 gives 3,000; with 1,000
                ' already accumulated, 2,000 remains.
                Dim mVALOR_EXENTO As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                mVALOR_EXENTO = mVALOR_EXENTO - mANUALES.Item("EX30").AcumuladoAnual
                mVALOR_EXENTO = IIf(mVALOR_EXENTO < 0, 0, mVALOR_EXENTO)

                ' Example with 2,000 remaining: Total 2,500 exempts 2,000 and taxes 500, Total
                ' 1,500 is all exempt, and no remaining exemption leaves everything taxable. A
                ' Total exactly equal to a positive remaining exemption matches none of the
                ' branches, so EX30 and the split keep the values they had.
                If .Item("30").total > mVALOR_EXENTO And mVALOR_EXENTO > 0 Then
                    .Item("EX30").Total = mVALOR_EXENTO
                    .Item("30").Exento = mVALOR_EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").total < mVALOR_EXENTO And mVALOR_EXENTO > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mVALOR_EXENTO = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Prices the indemnización entry 32. A captured entry, unless the key is F05, uses Cap1 days
    ''' at the daily wage or a Cap2 amount. Otherwise the first nonzero of AntiguedadMonto,
    ''' IndemnizacionMeses (as 30-day months), IndeminizacionDias and AntiguedadDias decides Cap1
    ''' and Total. Key F05 always takes this path and prices days with the entry's own Cap3 instead
    ''' of the daily wage. When all four sources are zero, Cap1 and Total keep their prior values.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS.Item("32")
            'Indemnizacion
            If mCONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                Else
                    mCONCEPTO.Total = 0
                End If

            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is kept as Total and converted back to days for Cap1.
                        ' Example: 12,000 at a wage of 400 gives Cap1 = 30.
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each. Example: 3 months at a wage of 400 give
                        ' Cap1 = 90 and Total 36,000.
                        mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Same order of sources, but Cap3 serves as the daily rate, so Cap3 has to
                        ' hold a rate before this runs. Example: 3 months with Cap3 = 500 give 90
                        ' days and 45,000.
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mCONCEPTO.Cap3
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mCONCEPTO.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mCONCEPTO.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mCONCEPTO.Cap3
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Computes entry 32A from a year count, fully taxable. Captured entries take years from Cap1
    ''' and Total from Cap2. Otherwise the years come from AntiguedadDias over 365, rounded up to
    ''' the next whole year when the fraction reaches 0.49. When the years are positive and the key
    ''' is F03 or the worker's Antiguedad is at least 15, Cap1 and Total are recomputed, which also
    ''' overrides a captured Total.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTOPE_EXENTO As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim AuxANOS As Double
                If mCONCEPTOS.Item("32A").Capturado Then
                    AuxANOS = mCONCEPTOS.Item("32A").Cap1
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    AuxANOS = mFINIQUITO.AntiguedadDias
                    AuxANOS = AuxANOS / 365
                    ' Example: 1,000 days is 2.74 years, whose fraction 0.74 rounds the count up
                    ' to 3. 900 days is 2.47 years, left as 2.47 since 0.47 < 0.49.
                    If AuxANOS - Decimal.Truncate(AuxANOS) >= 0.49 Then
                        AuxANOS = Decimal.Add(Decimal.Truncate(AuxANOS), 1)
                    Else
                        AuxANOS = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If
                If AuxANOS > 0 Then
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        ' Cap1 becomes years times Antiguedad times 365, and Total prices that
                        ' count at the daily wage. Both conditions write the same values, so a
                        ' worker matching both gets the same result.
                        mCONCEPTOS.Item("32A").Cap1 = AuxANOS * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS.Item("32A").Cap1 = AuxANOS * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If

                ' Nothing of 32A is exempt; Gravado is the whole Total on every path.
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
        Return Nothing

    End Function
    ''' <summary>
    ''' Copies a captured Cap1 into entry 32B's Total. An uncaptured entry is left untouched, and
    ''' Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Prices the prima de antigüedad entry 33 with a daily rate capped at twice the daily base
    ''' (UMA when AplicaUma is SI, else minimum wage). Captured entries use Cap1 days at that capped
    ''' rate or a Cap2 amount. Uncaptured entries are computed only for key F03, from
    ''' mFINIQUITO.Antiguedad years and PrimaAntiguedad; other keys leave the entry unchanged.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim AuxCTE12DíasSalMin As Double
            AuxCTE12DíasSalMin = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: a base of 100 caps the rate at 200, so a wage of 400 pays 200 per
                    ' day, while a wage of 150 pays 150.
                    If mTRABAJADOR.SueldoDiario > AuxCTE12DíasSalMin * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (AuxCTE12DíasSalMin * 2)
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
                    Dim nAntig As Double
                    nAntig = mFINIQUITO.Antiguedad

                    If mTRABAJADOR.SueldoDiario > AuxCTE12DíasSalMin * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = nAntig
                        ' Example: a capped rate of 200, PrimaAntiguedad 12 and 5 years give 200 *
                        ' 12 * 5 = 12,000, with Cap1 = 5.
                        mCONCEPTOS.Item("33").Total = (AuxCTE12DíasSalMin * 2) * mFINIQUITO.PrimaAntiguedad * nAntig
                    Else
                        mCONCEPTOS.Item("33").Cap1 = nAntig
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * nAntig
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

#Region "CALCULO DE UN FINIQUITO 40.-,  40A.- :"

    ''' <summary>
    ''' Takes a captured Cap1 as entry 40B's Total. It then adds 40B's Total to PGR1 whether or not
    ''' the entry was captured, so an uncaptured entry contributes whatever Total it already had.
    ''' None of it is exempt, and the last three parameters and mPERIODO are not read.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
            )
        Try
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR


                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured entry 41A takes Cap2 when nonzero, else Cap1, and copies the result into 53E.
    ''' Captured or not, its Total is then added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
        )
        Try
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR


                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total

                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' A captured 41C is Cap1 days at the daily wage, and the same amount is written into 40B as
    ''' fully taxable. 41C's Total is then added to PGR1. Example: 2 days at a wage of 400 put 800
    ''' into both 41C and 40B.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
        )
        Try
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR


                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0


                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker's savings fund as entry 44, fully exempt, and sets EX44 to the exempt
    ''' amount with a plain assignment. Captured entries take the first nonzero of Cap1, Cap2 and
    ''' Cap3 as an amount; otherwise the amount is the balance of saldo 54, when present, plus entry
    ''' 42's Total. p_44A_LiquidacionFondoAhorroEmpresa adds onto EX44 afterwards, so this method
    ''' has to run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_44 for the company side, using saldo 54A, and adds its exempt amount to EX44
    ''' instead of replacing it. Example: after p_44 left EX44 at 5,200, a 54A balance of 5,000 plus
    ''' 42's 200 brings EX44 to 10,400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo

                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


#End Region

#Region "CALCULO DE UN FINIQUITO 45.- VALES DE DESPENSA"


    ''' <summary>
    ''' Computes entry 45 and mirrors it into 49, with the exempt part capped at one daily base (UMA
    ''' or minimum wage per Exento_UMA) per day worked. The day count comes from DNOM, or DVIG when
    ''' DNOM is zero, plus SEPD and DPEND. Captured entries take Cap1 as the amount, fully exempt.
    ''' Otherwise the amount is wage times days times a voucher rate chosen by the first letter of
    ''' TipoTrabajador.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As String = "45"
        Dim DiasLaborados As Integer
        Dim ValorVales As Double
        Dim mValorTopeExento As Double
        Dim mValorExento As Double
        Try
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO

                Dim mVIGENTEMESANTERIOR As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                Dim mVIGENTEMESACTUAL As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                mVIGENTEMESANTERIOR += mVIGENTEMESACTUAL

                ' DNOM wins whenever it is nonzero, and DVIG is used only when DNOM is zero. Both
                ' zero leaves the count at 0 before SEPD and DPEND are added.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    DiasLaborados = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    DiasLaborados = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    DiasLaborados = .Item("DNOM").Total
                End If
                DiasLaborados = DiasLaborados + .Item("SEPD").Total + .Item("DPEND").Total

                Dim wValorLEY As Double = IIf(.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mValorTopeExento = wValorLEY * 30
                ' The monthly figure is divided back by 30, so the cap is simply the daily base
                ' times the days. Example: a base of 100 and 15 days give 1,500.
                mValorTopeExento = (mValorTopeExento / 30) * DiasLaborados

                ValorVales = 0
                .Item("45").Total = ValorVales
                If .Item("45").Capturado Then
                    ValorVales = .Item("45").Cap1
                    .Item("45").Total = ValorVales
                    ' A captured amount is exempt in full in 49 and EX49, with no cap applied.
                    .Item("49").Total = .Item("45").Total
                    'agregar percepcion gravada al total de percepciones
                    .Item("EX49").Total = ValorVales
                    .Item("49").Exento = ValorVales
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                Else
                    'Manejo de saldos de vales..
                    Dim wVAL_D As Double
                    ' Worker types starting with S use ValesDespensaSp; all others, including a
                    ' blank type, use ValesDespensaCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        wVAL_D = gPARAMS02.ValesDespensaSp
                    Else
                        wVAL_D = gPARAMS02.ValesDespensaCp
                    End If

                    'Saldo total
                    ValorVales = mTRABAJADOR.SueldoDiario * DiasLaborados * wVAL_D

                    .Item("45").Total = ValorVales

                    'Se reduce con en valor exento
                    mValorExento = IIf(.Item("45").Total <= mValorTopeExento, .Item("45").Total, mValorTopeExento)
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mValorExento
                    .Item("49").Exento = mValorExento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement 45A, fully taxable and added to PGR1. Only a captured entry
    ''' produces an amount: either Cap2 as a fixed value, or Cap1 as a monthly amount prorated by
    ''' this period's days and capped at thirty daily bases rounded to a whole number. Without
    ''' capture the entry stays at zero.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO
                mANUALES = mANUALES
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim wDiasMes As Double = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                ' Period days are DVIG, DVAC, SEPD and DPEND, less DAUS, plus DIASO, so these
                ' concept totals must already be filled when this runs.
                Dim DiasLaborales As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasLaborales -= .Item("DAUS").Total
                DiasLaborales += .Item("DIASO").Total
                Dim DiasLaboralesPrevios As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                DiasLaboralesPrevios -= mANUALES.Item("DAUS").AcumuladoMensual
                DiasLaboralesPrevios += mANUALES.Item("DIASO").AcumuladoMensual
                Dim wDiasLab As Double = DiasLaborales + DiasLaboralesPrevios
                Dim wValorLEY As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim wValorMensualLEY As Double = wValorLEY * 30
                ' Example: a daily base of 207.44 gives 6,223.2 for thirty days, rounded to 6,223.
                wValorMensualLEY = Math.Round(wValorMensualLEY, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 of 3,000 and 15 days give 1,500; with a base of 100 the
                        ' cap is 3,000, so 1,500 stands. A Cap2 amount is never capped.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasLaborales
                        If .Item("45A").Total > wValorMensualLEY Then
                            .Item("45A").Total = wValorMensualLEY
                        End If
                    End If
                Else

                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

#End Region


#Region "CALCULO DE UN FINIQUITO 49.- Y 50.- PREVISION SOCIAL"

    ''' <summary>
    ''' A captured entry 49Y takes Cap1. Otherwise it takes the balance of saldo 64 when present,
    ''' and if not, keeps the Total it already had.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO : mCONCEPTO = mCONCEPTOS.Item("49Y")
                If mCONCEPTO.Capturado Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Item("49Y").Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry changes 49Z, taking Cap1 as its Total; nothing else is computed here.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO : mCONCEPTO = mCONCEPTOS.Item("49Z")
                If mCONCEPTO.Capturado Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Passes the finiquito ISR calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, with
    ''' AplicaPagoSubs passed through. It is Overridable, so a derived class can substitute its own
    ''' rule.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try

            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured entry 53 takes Cap1; otherwise it copies entry 45's Total, using zero in place of
    ''' a negative amount.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

#Region "CALCULO DE UN FINIQUITO 55.- PENSION ALIMENTICIA"

#End Region

#Region "CALCULO DE UN FINIQUITO 58.- CUOTA SINDICAL"

    ''' <summary>
    ''' Computes entry 54B from both savings balances. A captured entry takes the first nonzero of
    ''' Cap1, Cap2 and Cap3. Otherwise, when saldo 54 exists, the total is saldo 54 plus saldo 54A
    ''' plus twice 42's Total, less the 54B already paid this year per mANUALES. Example: 5,000 +
    ''' 5,000 + 2 * 200 - 1,000 = 9,400. Without saldo 54 an uncaptured entry keeps its Total.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mPagosAnuales As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim mCONCEPTO As CLS_CONCEPTO : mCONCEPTO = mCONCEPTOS.Item("54B")
            With mCONCEPTOS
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
                    If Not mSALDOS.Item("54") Is Nothing Then
                        mCONCEPTO.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (.Item("42").Total * 2) - mPagosAnuales
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets entry 58 to zero, then uses a captured Cap1 if there is one. For workers with
    ''' CategoriaFactor S and a nonzero DVIG, it uses the fixed CuotaSindicalMonto when set, else 3%
    ''' of the daily wage per day of DVIG plus DPEND less DAUS. Example: a wage of 400 and 15 + 1 -
    ''' 2 = 14 days give 400 * 0.03 * 14 = 168. Other workers end at zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                mPERIODO = mPERIODO
                mTRABAJADOR = mTRABAJADOR
                mANUALES = mANUALES
                Dim DiasAusentismo As Double
                Dim JASN As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            DiasAusentismo = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * (0.03) * DiasAusentismo)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For companies 009 and 012 only, category S workers with at least one DNOM day get entry 58A.
    ''' It is either a captured Cap1 or the shortfall of this month's accumulated 58A below 69.
    ''' Example: 40 already accumulated gives 29. An accumulated 69 or more leaves Total unchanged,
    ''' as does any worker outside those conditions.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                mANUALES = mANUALES
                mPERIODO = mPERIODO
                mTRABAJADOR = mTRABAJADOR
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_ applied to entry 58B, topping the month's
    ''' accumulated amount up to 5. Example: 2 accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                mANUALES = mANUALES
                mPERIODO = mPERIODO
                mTRABAJADOR = mTRABAJADOR
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "SEGUROS - VIVIENDA Y GASTOS MEDICOS"

    ''' <summary>
    ''' Charges entry 66 only when entry 56 has a nonzero Total, so it has to run after whatever
    ''' sets 56. A captured Cap1 is used as is. Otherwise the charge is
    ''' gPARAMS02.PolizaSeguroInfonavit less what 66 accumulated in the bimester, and zero once that
    ''' is reached. Example: a policy of 15 with 10 accumulated gives 5.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO

                If mCONCEPTOS.Item("56").Total <> 0 Then
                    If mCONCEPTOS.Item("66").Capturado Then
                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                    Else

                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral

                        Else

                            mCONCEPTOS.Item("66").Total = 0

                        End If
                    End If
                Else
                    mCONCEPTOS.Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
        Exit Function
    End Function

#End Region

#Region "Calculo del finiquito"
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mTRABAJADOR = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            mPERIODO = mPERIODO
            Dim mDiasAcumFaltas As Integer = 0
            Dim mDiasIncapAus As Integer = 0
            Dim AuxFecha1, AuxFecha2 As Date

            With mCONCEPTOS
                Dim wFaltas As Integer = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        AuxFecha1 = mPERIODO.FechaCorteInicial
                        AuxFecha2 = mPERIODO.FechaCorteFinal
                    Else
                        AuxFecha1 = mPERIODO.FechaInicial
                        AuxFecha2 = mPERIODO.FechaFinal
                    End If
                    ' When FechaUltimoMov falls inside the window, the window starts there.
                    ' Example: a window from the 1st to the 15th with FechaUltimoMov on the 10th
                    ' counts rows from the 10th to the 15th; a date outside the window changes
                    ' nothing.
                    If CDate(mTRABAJADOR.FechaUltimoMov) >= AuxFecha1 And CDate(mTRABAJADOR.FechaUltimoMov) <= AuxFecha2 Then
                        AuxFecha1 = mTRABAJADOR.FechaUltimoMov
                    End If
                    Dim wAusentismos As DataTable = mTRABAJADOR.GetAusentismos()
                    Dim sql As String
                    Dim rows() As DataRow
                    If Not wAusentismos Is Nothing Then
                        sql = "(fecha_ausentismo>=#" & Format(AuxFecha1, "MM/dd/yyyy") & "#)" _
                            & " AND (fecha_ausentismo<=#" & Format(AuxFecha2, "MM/dd/yyyy") & "#)" _
                            & " AND (tipo_ausentismo IN ('I'))"
                        rows = wAusentismos.Select(sql)
                        wFaltas = rows.Length
                    End If
                    .Item("DINCAP").Total = wFaltas
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unexcused absence days into DIASF; a captured entry uses Cap1 instead. Otherwise, and
    ''' only when PagoVigencia is NO, every row of MOD_TABLAS.gdtFALTAS whose cve146 equals the
    ''' worker's trimmed key counts as one day. When PagoVigencia is anything other than NO, an
    ''' uncaptured entry keeps its prior values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mTRABAJADOR = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            mPERIODO = mPERIODO
            Dim mDiasDeFalta As Integer = 0
            With mCONCEPTOS
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        'Dias de faltas del trabajador tabla de ausentismos
                        Dim mSQLFALTAS As String
                        Dim mdFALTAS() As DataRow
                        Dim AuxFecha1, AuxFecha2 As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            AuxFecha1 = mPERIODO.FechaCorteInicial
                            AuxFecha2 = mPERIODO.FechaCorteFinal
                        Else
                            AuxFecha1 = mPERIODO.FechaInicial
                            AuxFecha2 = mPERIODO.FechaFinal
                        End If
                        If CDate(mTRABAJADOR.FechaUltimoMov) >= AuxFecha1 And CDate(mTRABAJADOR.FechaUltimoMov) <= AuxFecha2 Then
                            AuxFecha1 = mTRABAJADOR.FechaUltimoMov
                        End If

                        mSQLFALTAS = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                        mdFALTAS = MOD_TABLAS.gdtFALTAS.Select(mSQLFALTAS)
                        mDiasDeFalta = mdFALTAS.Length
                        ' Payroll type 1 caps the count at 6, so 9 rows give 6; other payroll
                        ' types keep the full count.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasDeFalta > 6 Then
                            mDiasDeFalta = 6
                        End If
                        .Item("DIASF").Cap1 = mDiasDeFalta
                        .Item("DIASF").Total = mDiasDeFalta

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVIG to days worked less vacation days, floored at zero; a nonzero Cap1 or a capture
    ''' flag forces Cap1 instead. With PagoConfianza on, non-SA workers in a month-end period are
    ''' held to at most 15 days before vacations when the period has 15 or more days. Every other
    ''' case uses the worker's DiasTrabajados, and DVAC must already be set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasTrabajados As Integer = 0
        Try
            mTRABAJADOR = mTRABAJADOR
            mPERIODO = mPERIODO
            mCONCEPTOS = mCONCEPTOS


            With mCONCEPTOS

                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin = True Then
                            ' Example: a 16-day period, a worker with 16 days and 2 vacation days
                            ' gives 15 - 2 = 13. A worker with exactly 15 days takes the else
                            ' branch and also gets 15 - 2 = 13.
                            If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total

                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else 'TODOS LOS NO SINDICALIZADOS BASE CERO
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If
                ' Vacation days above the days worked would make DVIG negative, and the floor
                ' keeps it at 0.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut dates into DAUS
    ''' and subtracts them from DVIG, floored at zero, so DVIG must already be computed. Example:
    ''' DVIG 15 with 3 matching rows leaves 12, and 20 rows leave 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mTRABAJADOR = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            mPERIODO = mPERIODO

            Dim wAusentismos As System.Data.DataTable
            Dim sql As String
            Dim rows() As DataRow
            Dim AUSENTISMOS As Integer
            Dim mFechaInicio As Date
            Dim mFechaFin As Date
            Dim mes As Integer
            Dim año As Integer


            With mCONCEPTOS
                mes = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                año = mPERIODO.FechaCorteFinal.Year.ToString

                ' A January cut end gives month 12 of the previous year.
                If mes <= 0 Then
                    mes = 12
                    año = año - 1
                End If

                mFechaInicio = New Date(año, mes, 23)
                mFechaFin = New Date(mPERIODO.FechaCorteFinal.Year, mPERIODO.FechaCorteFinal.Month, 22)


                wAusentismos = mTRABAJADOR.GetAusentismos
                If Not wAusentismos Is Nothing Then
                    sql = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    rows = wAusentismos.Select(sql)
                    AUSENTISMOS = rows.Length
                End If

                .Item("DAUS").Total = 0
                ' DAUS is replaced, not accumulated. Without an absence table AUSENTISMOS is 0 and
                ' DVIG is unchanged.
                .Item("DAUS").Total = AUSENTISMOS
                .Item("DVIG").Total = .Item("DVIG").Total - .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay TOTA (PERC less DEDU) to a whole unit and books the difference in REDO.
    ''' REDO is then added to DEDU, so PERC less DEDU equals the rounded TOTA. Example: a net of
    ''' 1,234.56 becomes TOTA 1,235 with REDO -0.44, which lowers DEDU by 0.44. Math.Round rounds
    ''' halves to even, so 1,234.50 becomes 1,234 with REDO 0.50.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mTRABAJADOR = mTRABAJADOR
            mPERIODO = mPERIODO
            mCONCEPTOS = mCONCEPTOS


            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim mTOTA As Double
                Dim mREDO As Double
                mTOTA = Math.Round(.Item("TOTA").Total, 0)
                mREDO = .Item("TOTA").Total - mTOTA
                mREDO = Math.Round(mREDO, 2)
                .Item("REDO").Total = mREDO
                .Item("TOTA").Total = mTOTA

                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
        Exit Function
    End Function

#End Region

    ''' <summary>
    ''' Passes the indemnización exemption split to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_; the
    ''' sequence runs it after entries 32 to 33 are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the full finiquito calculation as a fixed sequence over the shared concept collection.
    ''' Day counters come first, then perceptions, totals of perceptions and exempt and taxable
    ''' amounts, then taxes, deductions, provisions and final totals. The order matters because each
    ''' step reads totals set by earlier ones. LiqPrestamos is passed only to the deduction step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            'COMENZAMOS EL PROCESO DEL CÁLCULO
            'Sacando los días de pago de nómina
            'Dias Trabajados en el periodo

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
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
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
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' mHORAsEXTRAS is handed to p_10_HORAS_EXTRAS_FIN, which does not read it; the
            ' overtime amounts come from the concept entries.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A must run before 21 because it may load 21's Cap1 and mark it captured, which
            ' decides which routine p_21 calls.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The exemption split follows 32, 32A, 32B and 33 so that it sees their final Totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' p_44 assigns EX44 and p_44A adds to it, so these two keep this order; both read the
            ' 42 Total set by p_42_FondoAhorro just above.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' The vouchers read DNOM, DVIG, SEPD and DPEND, which the day-count calls at the top
            ' have already filled.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            '-----------------------------SEGUN ARTICULO 86-----------------------------
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            '-----------------------------SEGUN ARTICULO 86-----------------------------
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' d_56 and d_66 run only when DVIG is positive; without days worked, neither is called
            ' and their entries keep what they held.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' d_66 comes after d_56 because it reads 56's Total to decide whether to charge.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' An exception not caught inside a step stops the rest of the sequence here. The steps
            ' in this class catch their own exceptions, so a failure in one of them does not stop
            ' the sequence.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
