Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.COMPONENTES
Imports LORVAVEX.ESPIRIT.BOULEVARD
Imports LORVAVEX.ESPIRIT.PROCNASA.CONSTANTES

Partial Public Class CLS_LORROREN_fin
    Inherits CLS_LORROREN

    Private OPERACION As String

    ''' <summary>
    ''' Overtime for a settlement. Concept 10 is paid at double rate by hours, 11 at triple rate by
    ''' hours, and 17 and 18 at double rate by days. Concepts 10, 17 and 18 share one exemption cap
    ''' of five minimum wages (ten when concept 10 has 9 or more hours). The cap is used up in that
    ''' order, so EX17 only gets what EX10 left and EX18 what EX10 and EX17 left. Taxable parts go
    ''' to PGR1, and the three EX totals are added to EXEN at the end.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN( _
                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        '
        Try
            Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SueldoMinimo As Double
            Dim lResultado As Double
            Dim iRemuneracion As Integer
            '
            Dim mTRABAJADOR10 As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPERIODO10 As CLS_PERIODO = mPERIODO
            '
            mCPT("10").Total = 0
            mCPT("11").Total = 0
            mCPT("EX10").Total = 0
            '
            iRemuneracion = IIf(mCPT("10").Cap1 < 9, 1, 2)
            If mCPT("10").Capturado Then
                ' The cap is worked out inside each block that needs it, so lResultado only holds
                ' a value when at least one of 10, 17 or 18 is captured.
                SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR10, mPERIODO10)
                lResultado = SueldoMinimo * 5 * iRemuneracion
                If mCPT("10").Cap1 <> 0 Then
                    ' Hourly rate is the daily salary over an 8-hour day, doubled. With
                    ' SueldoDiario 400 and Cap1 = 6 hours: 400 / 8 = 50, * 2 = 100, * 6 = 600.
                    ' When no hours are given, Cap2 is taken as a ready amount.
                    mCPT("10").Total = mTRABAJADOR10.SueldoDiario / 8 * 2 * mCPT("10").Cap1
                Else
                    mCPT("10").Total = mCPT("10").Cap2
                End If
                '
                If mTRABAJADOR10.SueldoDiario <= SueldoMinimo Then
                    mCPT("EX10").Total = mCPT("10").Total
                    mCPT("10").Exento = mCPT("10").Total
                    mCPT("10").Gravado = mCPT("10").Total - mCPT("10").Exento
                Else
                    ' Above the minimum wage half the overtime is exempt, limited by the cap. With
                    ' cap 500, a Total of 600 gives half = 300, which fits: EX10 = 300 and PGR1 +=
                    ' 300. A Total of 1200 gives half = 600, above the cap: EX10 = 500 and PGR1 +=
                    ' 700.
                    If mCPT("10").Total / 2 <= lResultado Then
                        mCPT("EX10").Total = mCPT("10").Total / 2
                        mCPT("PGR1").Total += mCPT("10").Total / 2
                        mCPT("10").Exento = mCPT("10").Total / 2
                        mCPT("10").Gravado = mCPT("10").Total - mCPT("10").Exento
                    Else
                        mCPT("EX10").Total = lResultado
                        mCPT("PGR1").Total += mCPT("10").Total - lResultado
                        mCPT("10").Exento = lResultado
                        mCPT("10").Gravado = mCPT("10").Total - mCPT("10").Exento
                    End If
                End If
            End If
            '
            If mCPT("11").Capturado Then
                ' Triple time is always fully taxable. With SueldoDiario 400 and Cap1 = 2 hours:
                ' 400 / 8 * 3 * 2 = 300, all of which is added to PGR1.
                mCPT("11").Total = mTRABAJADOR10.SueldoDiario / 8 * 3 * mCPT("11").Cap1
                mCPT("PGR1").Total += mCPT("11").Total
                mCPT("11").Exento = 0
                mCPT("11").Gravado = mCPT("11").Total - mCPT("11").Exento
            End If
            '
            If mCPT("17").Capturado Then
                SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR10, mPERIODO10)
                lResultado = SueldoMinimo * 5 * iRemuneracion
                If mCPT("17").Cap1 <> 0 Then
                    ' Here Cap1 is multiplied by the full daily salary rather than an hourly rate,
                    ' so it counts days. With 400 and Cap1 = 1 the Total is 800.
                    mCPT("17").Total = mTRABAJADOR10.SueldoDiario * 2 * mCPT("17").Cap1
                Else
                    mCPT("17").Total = mCPT("17").Cap2
                End If
                If mTRABAJADOR10.SueldoDiario <= SueldoMinimo Then
                    mCPT("EX17").Total = mCPT("17").Total
                    mCPT("17").Exento = mCPT("17").Total
                    mCPT("17").Gravado = mCPT("17").Total - mCPT("17").Exento
                Else
                    ' Half of concept 17 must fit in whatever cap EX10 did not use. With cap 500
                    ' and EX10 = 300, a Total of 400 (half 200) fits exactly. A Total of 600 (half
                    ' 300) makes 600 > 500, so the else branch applies.
                    If mCPT("17").Total / 2 + mCPT("EX10").Total <= lResultado Then
                        mCPT("EX17").Total = mCPT("17").Total / 2
                        mCPT("PGR1").Total += mCPT("17").Total / 2
                        mCPT("17").Exento = mCPT("17").Total / 2
                        mCPT("17").Gravado = mCPT("17").Total - mCPT("17").Exento
                    Else
                        ' In this branch the daily salary is above the minimum, so EX10 was set to
                        ' at most the cap and the remainder here is not negative. Continuing the
                        ' example: EX17 = 500 - 300 = 200, and PGR1 += 600 - 200 = 400.
                        mCPT("EX17").Total = lResultado - mCPT("EX10").Total
                        '
                        mCPT("PGR1").Total += (mCPT("17").Total - mCPT("EX17").Total)
                        mCPT("17").Exento = lResultado - mCPT("EX10").Total
                        mCPT("17").Gravado = mCPT("17").Total - mCPT("17").Exento
                    End If
                End If
            End If
            '
            If mCPT("18").Capturado Then
                SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR10, mPERIODO10)
                lResultado = SueldoMinimo * 5 * iRemuneracion
                If mCPT("18").Cap1 <> 0 Then
                    mCPT("18").Total = mTRABAJADOR10.SueldoDiario * 2 * mCPT("18").Cap1
                Else
                    mCPT("18").Total = mCPT("18").Cap2
                End If
                If mTRABAJADOR10.SueldoDiario <= SueldoMinimo Then
                    mCPT("EX18").Total = mCPT("18").Total
                    mCPT("18").Exento = mCPT("18").Total
                    mCPT("18").Gravado = mCPT("18").Total - mCPT("18").Exento
                Else
                    ' Same rule as concept 17, but the remaining room is the cap minus both
                    ' earlier exemptions. Once EX10 + EX17 equals the cap, EX18 becomes 0 and all
                    ' of concept 18 is taxable.
                    If mCPT("18").Total / 2 + mCPT("EX10").Total + mCPT("EX17").Total <= lResultado Then
                        mCPT("EX18").Total = mCPT("18").Total / 2
                        mCPT("PGR1").Total += mCPT("18").Total / 2
                        mCPT("18").Exento = mCPT("18").Total / 2
                        mCPT("18").Gravado = mCPT("18").Total - mCPT("18").Exento
                    Else
                        mCPT("EX18").Total = lResultado - mCPT("EX10").Total - mCPT("EX17").Total
                        '
                        mCPT("PGR1").Total += (mCPT("18").Total - mCPT("EX18").Total)
                        mCPT("18").Exento = lResultado - mCPT("EX10").Total - mCPT("EX17").Total
                        mCPT("18").Gravado = mCPT("18").Total - mCPT("18").Exento
                    End If
                End If
            End If
            '
            mCPT("EXEN").Total += mCPT("EX10").Total
            mCPT("EXEN").Total += mCPT("EX17").Total
            mCPT("EXEN").Total += mCPT("EX18").Total
            '
        Catch ex As Exception
            ' Any failure, such as a missing key in the collection, is only shown to the user.
            ' Totals already written stay as they are, and the calling sequence continues.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sunday premium, concept 19. The amount comes from Cap3 as a fixed amount, from Cap2 Sundays
    ''' at the daily salary times gPARAMS02.PrimaDominical, or from Cap1 Sundays with the same
    ''' formula after exclusion checks, in that order of precedence. Each mode exempts up to one
    ''' minimum wage per Sunday and adds the excess to PGR1. In the Cap3 mode the Sunday count taken
    ''' for the limit is Cap2, so with Cap2 = 0 the limit is 0 and the whole amount is taxable.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************
        '* 19. PRIMA DOMINICAL    $PRDOM
        '* (SUELDO DIA_SINDICALIZACION * 25 % * 2 DOMINGOS)
        '*
        '* EXENTO           HASTA 1 SALARIO MINIMO   ZONA A
        '* GRAVABLE    EL RESTO DEL SALARIO MINIMO
        '**************************************************************************
        '
        Dim lDIAS_NOMINA As Double
        '

        Try
            Dim mTRABAJADOR19 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO19 As CLS_PERIODO = mPERIODO
            Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            lDIAS_NOMINA = mCPT("DVIG").Total - mCPT("DAUS").Total
            ' The block runs when any capture field is non-zero or the concept is flagged as
            ' captured. The ElseIf chain below then picks the first non-zero of Cap3, Cap2 and
            ' Cap1; with only Capturado set, none of the branches runs.
            If mCPT("19").Cap1 <> 0 _
                Or mCPT("19").Cap2 <> 0 _
                Or mCPT("19").Cap3 <> 0 _
                Or mCPT("19").Capturado Then
                '
                If mCPT("19").Cap3 <> 0 Then
                    mCPT("19").Total = mCPT("19").Cap3
                    Dim pSalarioMinimo As Double
                    pSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR19, mPERIODO19)
                    '
                    If mCPT("19").Total > pSalarioMinimo * mCPT("19").Cap2 Then
                        mCPT("EX19").Total = pSalarioMinimo * mCPT("19").Cap2
                        '
                        mCPT("PGR1").Total += mCPT("19").Total - (pSalarioMinimo * mCPT("19").Cap2)
                        mCPT("19").Exento = pSalarioMinimo * mCPT("19").Cap2
                        mCPT("19").Gravado = mCPT("19").Total - mCPT("19").Exento
                    Else
                        mCPT("EX19").Total = mCPT("19").Total
                        mCPT("19").Exento = mCPT("19").Total
                        mCPT("19").Gravado = mCPT("19").Total - mCPT("19").Exento
                    End If
                ElseIf mCPT("19").Cap2 <> 0 Then
                    ' Example with a factor of 0.25: 2 Sundays * 400 * 0.25 = 200. With a minimum
                    ' wage of 100 the limit is 200, which is not exceeded, so all 200 is exempt.
                    mCPT("19").Total = mCPT("19").Cap2 * mTRABAJADOR19.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim pSalarioMinimo As Double
                    pSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR19, mPERIODO19)
                    If mCPT("19").Total > pSalarioMinimo * mCPT("19").Cap2 Then
                        mCPT("EX19").Total = pSalarioMinimo * mCPT("19").Cap2
                        '
                        mCPT("PGR1").Total += mCPT("19").Total - (pSalarioMinimo * mCPT("19").Cap2)
                        mCPT("19").Exento = pSalarioMinimo * mCPT("19").Cap2
                        mCPT("19").Gravado = mCPT("19").Total - mCPT("19").Exento
                    Else
                        mCPT("EX19").Total = mCPT("19").Total
                        mCPT("19").Exento = mCPT("19").Total
                        mCPT("19").Gravado = mCPT("19").Total - mCPT("19").Exento
                    End If
                ElseIf mCPT("19").Cap1 <> 0 Then
                    ' Each parameter list and key are wrapped in commas, so only a whole listed key
                    ' matches and an empty key never does. Each exclusion leaves through Exit
                    ' Function before EX19 is added to EXEN.
                    If mTRABAJADOR19.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR19.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                    If mTRABAJADOR19.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR19.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                    If mTRABAJADOR19.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR19.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                    ' A worker whose first or second rest day is Sunday gets no Cap1-based
                    ' premium. Total, Exento and Gravado of concept 19 stay as they were on entry.
                    If mTRABAJADOR19.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR19.Descanso2.Trim = "DOMINGO" Then Exit Function
                    '
                    mCPT("19").Total = mCPT("19").Cap1 * mTRABAJADOR19.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim pSalarioMinimo As Double
                    pSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR19, mPERIODO19)
                    If mCPT("19").Total > pSalarioMinimo * mCPT("19").Cap1 Then
                        mCPT("EX19").Total = pSalarioMinimo * mCPT("19").Cap1
                        '
                        mCPT("PGR1").Total += mCPT("19").Total - (pSalarioMinimo * mCPT("19").Cap1)
                        mCPT("19").Exento = pSalarioMinimo * mCPT("19").Cap1
                        mCPT("19").Gravado = mCPT("19").Total - mCPT("19").Exento
                    Else
                        mCPT("EX19").Total = mCPT("19").Total
                        mCPT("19").Exento = mCPT("19").Total
                        mCPT("19").Gravado = mCPT("19").Total - mCPT("19").Exento
                    End If
                End If
            End If
            ' Reached whenever no exclusion exited, including when no capture field was set. In
            ' that case EX19 is not assigned in this call and whatever Total it already held is
            ' added to EXEN.
            mCPT("EXEN").Total += mCPT("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation pay, concept 20A. A captured value (Cap1 days at the daily salary, or
    ''' Cap2 as an amount) is fully taxable and added to PGR1. Otherwise settlements with key F09
    ''' take a day count from FactoresDiferentes by years of service and add nothing to PGR1. All
    ''' other keys accrue PrestacionVacaciones / 365 per day since the last anniversary. Afterwards
    ''' the resulting days feed DVAC, and they become the Cap1 of concept 21 so that the vacation
    ''' premium is calculated on them.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        '*************************************************************************************************
        '* 20A. VACACIONES PROPORCIONALES
        '
        '* PAGO DE VACACIONES      $VIG_ANU
        '* DIAS PENDIENTES POR VACACIONES NO GOZADAS
        'Encuentra el número de días de vacaciones que deben liquidarse al trabajador.
        'Base de la fórmula:
        '(Días de vacaciones que corresponden a cada registro) / (365 días que tiene un año) * (Días que
        'se le liquidan al trabajador)
        'A tope a la fecha de baja.
        'Finalmente, se obtiene el total monetario del concepto, multiplicando los días de vacaciones que
        'deben liquidarse, por el sueldo diario con que cuente actualmente.
        Dim mTRABAJADOR20A As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mDIAS_TRABAJADOS As Integer
        Dim mDIAS_VAC As Double
        Dim mDIAS_FIC As Integer
        Dim mTABLA_DIAS As DataTable
        Dim mFECHA_INICIO As Date
        Dim mDIAS_PROP As Double
        Dim mBASE_PRIMA As Double
        Dim mEXENTO As Double
        Dim mFAC_DIF As DataRow
        Dim mFECHAB As Date
        Dim lDias_30 As Integer
        '
        Try

            If mCPT("20A").Capturado Then
                '******************************************************************************************
                If mCPT("20A").Cap1 <> 0 Then
                    mCPT("20A").Total = mCPT("20A").Cap1 * mTRABAJADOR20A.SueldoDiario
                Else
                    mCPT("20A").Total = mCPT("20A").Cap2
                End If
                mCPT("PGR1").Total += mCPT("20A").Total
                mCPT("20A").Exento = 0
                mCPT("20A").Gravado = mCPT("20A").Total - mCPT("20A").Exento

            Else
                '******************************************************************************************
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    mDIAS_PROP = 0
                    ' If the anniversary date returned is later than the leave date, one year is
                    ' subtracted, so the counting window never starts after FechaBaja.
                    mFECHAB = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < mFECHAB Then
                        mFECHAB = DateAdd(DateInterval.Year, -1, mFECHAB)
                    End If
                    ' The + 1 counts both the anniversary and the leave day. An anniversary on the
                    ' 1st of a month and a leave on the 10th give 10 days.
                    mDIAS_FIC = DateDiff(DateInterval.Day, mFECHAB, mFINIQUITO.FechaBaja) + 1
                    ' Daily accrual of entitlement. With PrestacionVacaciones = 12 and 10 days: 12
                    ' / 365 * 10 ≈ 0.3288 days, and at SueldoDiario 400 the amount is about
                    ' 131.51.
                    mDIAS_VAC = mTRABAJADOR20A.PrestacionVacaciones / 365
                    mDIAS_PROP = mDIAS_PROP + (mDIAS_VAC * mDIAS_FIC)
                    mBASE_PRIMA = mDIAS_PROP * mTRABAJADOR20A.SueldoDiario
                    mEXENTO = (mBASE_PRIMA + mCPT("20A").Total) * (mTRABAJADOR20A.PrestacionPrimaVacacional / 100)
                    '
                    mCPT("20A").Cap1 = mDIAS_PROP
                    mCPT("20A").Total = mBASE_PRIMA
                    mCPT("PGR1").Total += mBASE_PRIMA
                    mCPT("20A").Exento = 0
                    mCPT("20A").Gravado = mCPT("20A").Total - mCPT("20A").Exento
                    ' Concept 21 is cleared so that the seeding step below always refills it from
                    ' the days just computed, overriding any earlier capture of 21.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Years of service by integer division with a minimum of 1. 200 days gives 0,
                    ' raised to 1; 500 gives 1; 800 gives 2. This year count selects the row of
                    ' the factor table.
                    lDias_30 = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    lDias_30 = lDias_30 \ 365
                    lDias_30 = Decimal.Truncate(lDias_30)
                    lDias_30 = IIf(lDias_30 <= 0, 1, lDias_30)
                    mDIAS_PROP = 0
                    mTABLA_DIAS = mFINIQUITO.FactoresDiferentes _
                        (mFINIQUITO.ClaveCompania, "SAE", "SA", lDias_30)
                    If Not (mTABLA_DIAS Is Nothing) Then
                        ' Only the first row is used. A table with no rows raises an exception
                        ' here, which the Catch reports, and concept 20A keeps its earlier values.
                        mFAC_DIF = mTABLA_DIAS.Rows(0)
                        ' A null VACACIONES_DIF counts as 0 days, giving a zero Total. In this
                        ' branch nothing is added to PGR1.
                        mDIAS_PROP = IIf(Not IsDBNull(mFAC_DIF.Item("VACACIONES_DIF")), mFAC_DIF.Item("VACACIONES_DIF"), 0)
                    End If
                    mCPT("20A").Cap1 = mDIAS_PROP
                    mCPT("20A").Total = mDIAS_PROP * mTRABAJADOR20A.SueldoDiario
                    mCPT("20A").Exento = 0
                    mCPT("20A").Gravado = mCPT("20A").Total - mCPT("20A").Exento
                End If
            End If
            '
            mCONCEPTOS("DVAC").Total = mCPT("20A").Cap1
            '
            If mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado Then
                If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                    mCONCEPTOS("21").Cap1 = mCPT("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If
            '
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Routes concept 21 to the captured or proportional premium routine of the base class. Because
    ''' p_20A_VacacionesProporcion usually seeds concept 21 as captured, the captured routine is the
    ''' normal path when it runs first, as it does in ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '**********************************************************************************
        '*21. VACACIONES PRIMA            $PRVAC
        '**********************************************************************************
        '
        Dim mTRABAJADOR21 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODO21 As CLS_PERIODO = mPERIODO
        Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mCPT_ANU As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        '
        Try
            If mCPT("21").Capturado Or mCPT("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR21, mPERIODO21, mCPT, mCPT_ANU)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR21, mPERIODO21, mCPT, mCPT_ANU)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional Christmas bonus, concept 30. A captured Cap1 or Cap2 is taken as an amount.
    ''' Otherwise F09 settlements use AGUINALDO_DIF days from FactoresDiferentes, and others accrue
    ''' PrestacionAguinaldo / 365 for each day worked this year net of absences. In every case the
    ''' exemption is 30 minimum wages less what EX30 has already accumulated this year, and the
    ''' taxable excess goes to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion( _
                   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        '*************************************************************************************************
        '* 30. AGUINALDO PROPORCIONAL
        '
        '*AGUINALDO               $AGUI
        'Calcula los días que le corresponden al trabajador conforme el periodo trabajado por él:
        '(Días de aguinaldo que le corresponden) / (365 días que tiene un año) * (Días laborados)
        'Los días laborados van del inicio del año (o la fecha de ingreso) a la fecha de baja,
        'menos las faltas.
        '*CON EXENCION DE 30 SALARIOS MINIMOS
        '
        Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR30 As CLS_TRABAJADOR = mTRABAJADOR
        Dim mPERIODO30 As CLS_PERIODO = mPERIODO
        '
        Dim MesNomina As String
        Dim DiasSueldo As Integer
        Dim AguinaldoDiario As Double
        Dim ImporteAguinaldo As Double
        Dim SMgv As Double
        Dim lDIAS_AGUI As Integer
        Dim mDIAS_EXENTO As Double
        Dim mLimiteExento As Double
        Dim mDiasAusentismos As Integer
        Dim mAUSENTISMOS As DataTable
        Dim mFILTRO As String
        Dim mDIAS_IMSS As DataRow()
        Dim mDIAS_GOZAR As Integer
        Dim mTABLA_DIAS As DataTable
        Dim mFAC_DIF As DataRow
        '
        Try

            If mCPT("30").Capturado Then
                '******************************************************************************************
                If mCPT("30").Cap1 <> 0 Then
                    mCPT("30").Total = mCPT("30").Cap1
                ElseIf mCPT("30").Cap2 <> 0 Then
                    mCPT("30").Total = mCPT("30").Cap2
                Else
                    mCPT("30").Total = 0
                End If
            Else
                '******************************************************************************************
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim mFECHA30 As Date
                    Dim mDIAS_IMSS30 As String
                    '
                    mFECHA30 = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' The accrual starts on January 1 of the leave year, or on the hire date when
                    ' the worker joined during that year.
                    If mFINIQUITO.FechaIngreso >= mFECHA30 Then
                        'ADQUIRIO LOS DERECHOS LABORALES EN EL AÑO EN QUE LABORO
                        mFECHA30 = mFINIQUITO.FechaIngreso
                    End If
                    ' DataTable.Select filter. Dates go between # signs in MM/dd/yyyy form, as
                    ' DataColumn expressions expect, and only absence types F, P, X and S reduce
                    ' the bonus days.
                    mDIAS_IMSS30 = "(fecha_ausentismo>=#" & _
                                    Format(mFECHA30, "MM/dd/yyyy") & "#) " & _
                                    "AND (fecha_ausentismo<=#" & _
                                    Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " & _
                                    "AND (tipo_ausentismo IN ('F','P','X','S'))"
                    mAUSENTISMOS = mTRABAJADOR30.GetAusentismos
                    If Not (mAUSENTISMOS Is Nothing) Then
                        ' Each matching row counts as one day. With no absence table the count
                        ' stays 0.
                        mDIAS_IMSS = mAUSENTISMOS.Select(mDIAS_IMSS30)
                        mDiasAusentismos = mDIAS_IMSS.Length
                    End If
                    '
                    lDIAS_AGUI = DateDiff(DateInterval.Day, mFECHA30, mFINIQUITO.FechaBaja)
                    lDIAS_AGUI = lDIAS_AGUI - mDiasAusentismos
                    ' A leave date before the start of the window can only occur with a hire date
                    ' after the leave date; then the day count is forced to 0.
                    If mFINIQUITO.FechaBaja >= mFECHA30 Then
                        lDIAS_AGUI += 1
                    Else
                        lDIAS_AGUI = 0
                    End If
                    '
                    AguinaldoDiario = mTRABAJADOR30.PrestacionAguinaldo / 365
                    DiasSueldo = lDIAS_AGUI
                    ' Continuing the example with PrestacionAguinaldo = 15 and SueldoDiario 400:
                    ' 15 / 365 * 86 ≈ 3.534 days, for about 1413.70.
                    ImporteAguinaldo = AguinaldoDiario * DiasSueldo * mTRABAJADOR30.SueldoDiario
                    'PARA CONFIRMACION DEL USUARIO
                    mCPT("30").Cap1 = AguinaldoDiario * DiasSueldo
                    mCPT("30").Total = ImporteAguinaldo
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Same year count as in vacation pay: integer years of service with a minimum
                    ' of 1, used to pick the row of the factor table.
                    lDIAS_AGUI = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    lDIAS_AGUI = lDIAS_AGUI \ 365
                    lDIAS_AGUI = Decimal.Truncate(lDIAS_AGUI)
                    lDIAS_AGUI = IIf(lDIAS_AGUI <= 0, 1, lDIAS_AGUI)
                    DiasSueldo = 0
                    mTABLA_DIAS = mFINIQUITO.FactoresDiferentes _
                        (mFINIQUITO.ClaveCompania, "SAE", "SA", lDIAS_AGUI)
                    If Not (mTABLA_DIAS Is Nothing) Then
                        mFAC_DIF = mTABLA_DIAS.Rows(0)
                        DiasSueldo = IIf(Not IsDBNull(mFAC_DIF.Item("AGUINALDO_DIF")), _
                                                mFAC_DIF.Item("AGUINALDO_DIF"), 0)
                    End If
                    mCPT("30").Cap1 = DiasSueldo
                    mCPT("30").Total = DiasSueldo * mTRABAJADOR30.SueldoDiario
                End If
            End If
            '
            mLimiteExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            mLimiteExento -= mANUALES("EX30").AcumuladoAnual
            mLimiteExento = IIf(mLimiteExento < 0, 0, mLimiteExento)
            '
            If mCPT("30").Total > mLimiteExento Then
                mCPT("EX30").Total = mLimiteExento
                mCPT("PGR2").Total += (mCPT("30").Total - mCPT("EX30").Total)
                mCPT("30").Exento = mLimiteExento
                mCPT("30").Gravado = mCPT("30").Total - mCPT("30").Exento
            Else
                mCPT("EX30").Total = mCPT("30").Total
                mCPT("PGR2").Total += (mCPT("30").Total - mCPT("EX30").Total)
                mCPT("30").Exento = mCPT("30").Total
                mCPT("30").Gravado = mCPT("30").Total - mCPT("30").Exento
            End If
            '
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Indemnity, concept 32. Captured values are used unless the settlement key is F05: Cap1 days
    ''' at the daily salary, or Cap2/Cap3 as amounts. Uncaptured amounts come from the settlement
    ''' record in the order AntiguedadMonto, IndemnizacionMeses as 30-day months,
    ''' IndeminizacionDias, AntiguedadDias. The first non-zero of these wins, and when all are zero
    ''' concept 32 is left unchanged. No exemption or PGR total is set here;
    ''' c_EXENTOS_INDEMNIZACION_ splits it later.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        '**************************************************************************************
        '*32.INDEMNIZACION  $INDEMN
        '*POR FINIQUITO LEY      2 MESES + 12 DIAS POR AÑO
        '*POR DESPIDO INJUSTIFICADO JCA 3 MESES + 20 DIAS AÑO
        '**************************************************************************************
        '
        Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR32 As CLS_TRABAJADOR = mTRABAJADOR
        Dim mPERIODO32 As CLS_PERIODO = mPERIODO
        '
        Try

            ' With key F05 the capture is ignored and the F05 branch below runs, taking Cap3 as
            ' the daily rate instead of SueldoDiario.
            If mCPT("32").Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                '******************************************************************************************
                If mCPT("32").Cap1 <> 0 Then
                    mCPT("32").Total = mCPT("32").Cap1 * mTRABAJADOR32.SueldoDiario
                ElseIf mCPT("32").Cap2 <> 0 Then
                    mCPT("32").Total = mCPT("32").Cap2
                ElseIf mCPT("32").Cap3 <> 0 Then
                    mCPT("32").Total = mCPT("32").Cap3
                Else
                    mCPT("32").Total = 0
                End If
            Else

                '******************************************************************************************
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    '***************************************************************
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is shown back as its equivalent days: 30000 / 400 = 75
                        ' days.
                        mCPT("32").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR32.SueldoDiario
                        mCPT("32").Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCPT("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        ' Months count as 30 days each: 3 months * 30 * 400 = 36000, with Cap1 =
                        ' 90.
                        mCPT("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR32.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCPT("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        mCPT("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR32.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCPT("32").Cap1 = mFINIQUITO.AntiguedadDias
                        mCPT("32").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR32.SueldoDiario
                    End If
                Else
                    '**************************************************************************************
                    '*32.INDEMNIZACION  $INDEMN    POR DESPIDO INJUSTIFICADO JCA 3 MESES + 20 DIAS AÑO
                    '**************************************************************************************
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Same precedence as above, but Cap3 of concept 32 is the daily rate, so
                        ' with F05 the user must enter that rate in Cap3.
                        mCPT("32").Cap1 = mFINIQUITO.AntiguedadMonto / mCPT("32").Cap3
                        mCPT("32").Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCPT("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCPT("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mCPT("32").Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCPT("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        mCPT("32").Total = mFINIQUITO.IndeminizacionDias * mCPT("32").Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCPT("32").Cap1 = mFINIQUITO.AntiguedadDias
                        mCPT("32").Total = mFINIQUITO.AntiguedadDias * mCPT("32").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Twenty-days-per-year indemnity, concept 32A. A captured Cap1 or Cap2 is used as an amount.
    ''' Otherwise it is computed when the settlement key is F03 or seniority is at least 15; both
    ''' blocks use the same formula, so the second one simply recomputes it when both hold. The
    ''' Total is added to PGR3 and left fully taxable until c_EXENTOS_INDEMNIZACION_ splits it.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        '
        Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim dINDEMNIZACION_20 As Double
        Dim mDIAS_FINIQUITO As Double
        Dim lLIMITE_EXENTO32A As Double
        '
        Try

            lLIMITE_EXENTO32A = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS("32A").Capturado Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mDIAS_FINIQUITO = mFINIQUITO.AntiguedadDias
                    mDIAS_FINIQUITO = mDIAS_FINIQUITO / 365
                    ' Years are rounded up only when the fraction is 0.49 or more; otherwise the
                    ' fractional value is kept as is. 2000 / 365 ≈ 5.479 stays 5.479, while 2010 /
                    ' 365 ≈ 5.507 becomes 6. The Double is converted implicitly to Decimal for
                    ' Truncate.
                    If (mDIAS_FINIQUITO - Decimal.Truncate(mDIAS_FINIQUITO)) >= 0.49 Then
                        mDIAS_FINIQUITO = Decimal.Add(Decimal.Truncate(mDIAS_FINIQUITO), 1)
                    Else
                        mDIAS_FINIQUITO = mFINIQUITO.AntiguedadDias / 365
                    End If
                    ' Cap1 holds the rounded year factor times seniority expressed in days, and
                    ' the Total is that figure times the daily salary.
                    mCONCEPTOS("32A").Cap1 = mDIAS_FINIQUITO * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mDIAS_FINIQUITO = mFINIQUITO.AntiguedadDias
                    mDIAS_FINIQUITO = mDIAS_FINIQUITO / 365
                    If (mDIAS_FINIQUITO - Decimal.Truncate(mDIAS_FINIQUITO)) >= 0.49 Then
                        mDIAS_FINIQUITO = Decimal.Add(Decimal.Truncate(mDIAS_FINIQUITO), 1)
                    Else
                        mDIAS_FINIQUITO = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS("32A").Cap1 = mDIAS_FINIQUITO * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If
            '
            mCPT("PGR3").Total += mCPT("32A").Total
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            '
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retirement bonus, concept 32B. When captured, Cap1 or else Cap2 is the amount; without a
    ''' capture the existing Total is kept. The Total is always added to PGR2 and left fully
    ''' taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '****************************************************************************************************
        '*32B.GRATIFICACION RETIRO   $GRARET
        '****************************************************************************************************
        '
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        mCPT = mCONCEPTOS
        '
        Try
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If
            '
            mCPT("PGR2").Total += mCPT("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            '
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seniority premium, concept 33. The daily base is capped at two zone minimum wages. A
    ''' captured Cap1 is a day count at that base, Cap2 a fixed amount. Otherwise, for key F03 or
    ''' seniority of at least 15, PrimaAntiguedad times the capped base times rounded years gives
    ''' the Total. No PGR total is touched here; c_EXENTOS_INDEMNIZACION_ sets the exempt part.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        '**************************************************************************************************
        '* 33. PRIMA DE ANTIGUEDAD   $PART
        '*PAGO COMPLETO SI ES BAJA POR RENUNCIA (DESPUES DE 15 AÑOS)
        '   TOPE DE 2 SALARIOS MINIMOS POR DIA
        '**************************************************************************************************
        '
        Dim dSalarioMinimo As Double
        Dim dAntiguedad As Double

        Try
            ' This method takes the zone minimum from gPARAMS02 directly, not through
            ' GetSalarioMinimo_.
            dSalarioMinimo = gPARAMS02.SalarioMinimoZona
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Example: minimum 100, cap 200. A daily salary of 400 is limited to 200, so
                    ' Cap1 = 10 gives 2000; a daily salary of 150 gives 1500.
                    If mTRABAJADOR.SueldoDiario > dSalarioMinimo * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (dSalarioMinimo * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    dAntiguedad = mFINIQUITO.Antiguedad
                    ' Unlike 32A, a fraction below 0.49 is dropped. 7.6 years becomes 8 and 7.4
                    ' becomes 7. With a base of 200 and PrimaAntiguedad 12, 8 years give 200 * 12
                    ' * 8 = 19200.
                    If (dAntiguedad - Decimal.Truncate(dAntiguedad)) >= 0.49 Then
                        dAntiguedad = Decimal.Add(Decimal.Truncate(dAntiguedad), 1)
                    Else
                        dAntiguedad = Decimal.Truncate(dAntiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > dSalarioMinimo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (dSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * dAntiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * dAntiguedad
                    End If
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    dAntiguedad = mFINIQUITO.Antiguedad
                    If (dAntiguedad - Decimal.Truncate(dAntiguedad)) >= 0.49 Then
                        dAntiguedad = Decimal.Add(Decimal.Truncate(dAntiguedad), 1)
                    Else
                        dAntiguedad = Decimal.Truncate(dAntiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > dSalarioMinimo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (dSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * dAntiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * dAntiguedad
                    End If
                End If
            End If
            '
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality bonus, concept 40B: a captured Cap1 is the amount, and any Total is added to
    ''' PGR1 as fully taxable. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later and can overwrite 40B's
    ''' Total, Exento and Gravado; the PGR1 amount added here is not revisited.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR40B As CLS_TRABAJADORc = mTRABAJADOR
        '
        '*************************************************************************
        '*      40B. PREMIO PUNTUALIDAD  $
        '*************************************************************************
        Try
            If mCPT("40B").Capturado Then
                mCPT("40B").Total = mCPT("40B").Cap1
            End If
            '
            mCPT("PGR1").Total += mCPT("40B").Total
            mCONCEPTOS("40B").Exento = 0
            mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus, concept 41A. A captured Cap2 amount takes precedence over Cap1, and the
    ''' result is copied into 53E. The Total, captured or not, goes to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*********************************************************************************
        '* 41A. PREMIO ASISTENCIA $SINFAL PREMIO DE ASISTENCIA
        '*********************************************************************************
        Try
            Dim mTRABAJADOR41A As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '
            ' *******************************************************************************
            'CAPTURA
            If mCPT("41A").Capturado Then
                If mCPT("41A").Cap2 <> 0 Then
                    mCPT("41A").Total = mCPT("41A").Cap2
                Else
                    mCPT("41A").Total = mCPT("41A").Cap1
                End If
                mCPT("53E").Total = mCPT("41A").Total
            End If
            '
            mCPT("PGR1").Total += mCPT("41A").Total
            mCONCEPTOS("41A").Exento = 0
            mCONCEPTOS("41A").Gravado = mCONCEPTOS("41A").Total - mCONCEPTOS("41A").Exento
            '
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus, concept 41C, at Cap1 days times the daily salary. When captured it also
    ''' replaces the Total of concept 40B with the same amount, fully taxable. 41C's Total is added
    ''' to PGR1, and 40B's rewritten amount is not added again here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        '*************************************************************************
        '*41C   PREMIO ASISTENCIA CC
        '*************************************************************************
        Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR41C As CLS_TRABAJADORc = mTRABAJADOR
        '
        Try
            If mCPT("41C").Capturado Then
                mCPT("41C").Total = mCPT("41C").Cap1 * mTRABAJADOR41C.SueldoDiario
                mCONCEPTOS("40B").Total = mCONCEPTOS("41C").Total
                mCONCEPTOS("40B").Exento = 0
                mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento
            End If
            '
            mCPT("PGR1").Total += mCPT("41C").Total
            mCONCEPTOS("41C").Exento = 0
            mCONCEPTOS("41C").Gravado = mCONCEPTOS("41C").Total - mCONCEPTOS("41C").Exento
            '
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Worker savings-fund payout, concept 44, treated as fully exempt. A capture uses the first
    ''' non-zero of Cap1, Cap2 or Cap3. Otherwise the saved balance "54" plus the current concept 42
    ''' amount is paid. If that balance is missing, the 42 amount is added on top of whatever Total
    ''' 44 already had. EX44 is assigned here, while p_44A_LiquidacionFondoAhorroEmpresa adds to it
    ''' when uncaptured, so running this one first makes EX44 the sum of both.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador( _
              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        '
        '****************************************************************************************************
        '* LIQUIDACION FONDO AHORRO TRABAJADOR
        '****************************************************************************************************
        Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        '
        Try
            If mCONCEPTOS("44").Capturado Then
                '
                If mCONCEPTOS("44").Cap1 <> 0 Then
                    mCONCEPTOS("44").Total = mCONCEPTOS("44").Cap1
                ElseIf mCONCEPTOS("44").Cap2 <> 0 Then
                    mCONCEPTOS("44").Total = mCONCEPTOS("44").Cap2
                ElseIf mCONCEPTOS("44").Cap3 <> 0 Then
                    mCONCEPTOS("44").Total = mCONCEPTOS("44").Cap3
                Else
                    mCONCEPTOS("44").Total = 0
                End If
                mCONCEPTOS("44").Exento = mCONCEPTOS("44").Total
                mCONCEPTOS("EX44").Total = mCONCEPTOS("44").Exento
            Else
                If Not (mSALDOS("54") Is Nothing) Then
                    mCONCEPTOS("44").Total = mSALDOS("54").Saldo
                    mCONCEPTOS("44").Exento = mSALDOS("54").Saldo
                End If
                mCONCEPTOS("44").Total += mCONCEPTOS("42").Total
                mCONCEPTOS("44").Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = mCONCEPTOS("44").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company savings-fund payout, concept 44A, same rules as concept 44 but from balance "54A".
    ''' In the uncaptured branch EX44 is increased rather than replaced, so it accumulates on top of
    ''' the worker-fund exemption. The captured branch replaces EX44.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa( _
              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        '
        '****************************************************************************************************
        '* LIQUIDACION FONDO AHORRO EMPRESA
        '****************************************************************************************************
        Try
            If mCONCEPTOS("44A").Capturado Then
                '
                If mCONCEPTOS("44A").Cap1 <> 0 Then
                    mCONCEPTOS("44A").Total = mCONCEPTOS("44A").Cap1
                ElseIf mCONCEPTOS("44A").Cap2 <> 0 Then
                    mCONCEPTOS("44A").Total = mCONCEPTOS("44A").Cap2
                ElseIf mCONCEPTOS("44A").Cap3 <> 0 Then
                    mCONCEPTOS("44A").Total = mCONCEPTOS("44A").Cap3
                Else
                    mCONCEPTOS("44A").Total = 0
                End If
                mCONCEPTOS("44A").Exento = mCONCEPTOS("44A").Total
                mCONCEPTOS("EX44").Total = mCONCEPTOS("44A").Exento
            Else
                If Not (mSALDOS("54A") Is Nothing) Then
                    mCONCEPTOS("44A").Total = mSALDOS("54A").Saldo
                    mCONCEPTOS("44A").Exento = mSALDOS("54A").Saldo
                End If
                mCONCEPTOS("44A").Total += mCONCEPTOS("42").Total
                mCONCEPTOS("44A").Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total += mCONCEPTOS("44A").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Grocery vouchers, concept 45. The day count is DNOM when non-zero, otherwise DVIG, plus SEPD
    ''' and DPEND. A capture takes Cap1 as the amount; otherwise it is daily salary * days * a
    ''' voucher factor chosen by worker type. The exempt part is limited to zone minimum wage times
    ''' those days, counting this month's earlier 45 payments, and is written to EX49, EXEN and
    ''' concept 49. The rest goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '**************************************************************************
        '* Nuevo Cálculo Vales de Despensa
        '****************************************************************************
        ' DPEND Días Pendientes
        ' DVIG Días Trabajados
        ' SEPD Séptimo día
        ' DNOM Días de Nómina
        '****************************************************************************
        '*PERCEPCION 45 VALES DESPENSA
        '****************************************************************************
        Dim lSaldoVales As Double
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mPRC As CLS_COLLECTION_CONCEPTOS
        '
        Dim lFechaBaja As Date
        Dim pDiasTrabajados As Integer
        Dim pDiasImpuesto As Integer
        Dim pSalarioMinimo As Double
        Dim pMontoSal As Double
        Dim lSaldoEmpresa As Double
        Dim sFechaBaja As String
        Dim dValeDespensa As Double
        Dim pValeDespensaExento As Double

        Try
            Dim mPERIODO45 As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR45 As CLS_TRABAJADORc = mTRABAJADOR
            mCPT = mCONCEPTOS
            mPRC = mANUALES
            '
            lSaldoVales = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior( _
                                mTRABAJADOR45.Clave.Trim, _
                                mPERIODO45.Ejercicio, _
                                mPERIODO45.MesAcumula)
            lSaldoVales += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual( _
                                mTRABAJADOR45.Clave.Trim, _
                                mPERIODO45.Ejercicio, _
                                mPERIODO45.MesAcumula)
            ' Example: DVIG 12 and DNOM 0 give 12; DVIG 12 and DNOM 15 give 15. When both are zero
            ' the count starts at 0 and only SEPD and DPEND are added.
            If mCPT("DVIG").Total <> 0 And mCPT("DNOM").Total = 0 Then
                pDiasTrabajados = mCPT("DVIG").Total
            ElseIf mCPT("DVIG").Total = 0 And mCPT("DNOM").Total <> 0 Then
                pDiasTrabajados = mCPT("DNOM").Total
            ElseIf mCPT("DVIG").Total <> 0 And mCPT("DNOM").Total <> 0 Then
                pDiasTrabajados = mCPT("DNOM").Total
            End If
            pDiasTrabajados += mCPT("SEPD").Total + mCPT("DPEND").Total
            pDiasImpuesto = pDiasTrabajados
            '****************************************************************************
            pMontoSal = gPARAMS02.SalarioMinimoZona
            ' The * 30 / 30 cancels out, so the limit is the zone minimum times the days: 100 * 15
            ' = 1500.
            pSalarioMinimo = pMontoSal * 30
            pSalarioMinimo = pSalarioMinimo / 30 * pDiasImpuesto
            '
            ' Calcula percepción 45
            '****************************************************************************
            lSaldoEmpresa = 0
            mCPT("45").Total = lSaldoEmpresa
            If mCPT("45").Capturado Then
                lSaldoEmpresa = mCPT("45").Cap1
            Else
                ' Workers whose type starts with "S" take the ValesDespensaSp factor, all others
                ' ValesDespensaCp.
                If Mid(mTRABAJADOR45.TipoTrabajador.Trim, 1, 1) = "S" Then
                    dValeDespensa = gPARAMS02.ValesDespensaSp
                Else
                    dValeDespensa = gPARAMS02.ValesDespensaCp
                End If
                lSaldoEmpresa = mTRABAJADOR45.SueldoDiario * pDiasTrabajados * dValeDespensa
            End If
            mCPT("45").Total = lSaldoEmpresa
            ' The exemption split runs only for a non-zero voucher amount and when Cap2 of concept
            ' 45 is zero.
            If Not (lSaldoEmpresa = 0) And mCPT("45").Cap2 = 0 Then
                If pSalarioMinimo > 0 Then
                    If ((lSaldoEmpresa + mPRC("45").AcumuladoMensual) > pSalarioMinimo) Then
                        lSaldoEmpresa = pSalarioMinimo
                    End If
                End If
                '
                If (lSaldoEmpresa - Decimal.Truncate(lSaldoEmpresa)) > 0.5 Then
                    lSaldoEmpresa = Decimal.Add(Decimal.Truncate(lSaldoEmpresa), 1)
                Else
                    lSaldoEmpresa = Decimal.Truncate(lSaldoEmpresa)
                End If
                ' Example with a limit of 1500 and nothing paid earlier this month: a Total of
                ' 1200 is fully exempt. A Total of 1800 exempts 1500 and adds 300 to PGR1. Once
                ' earlier payments plus this Total pass the limit, the exemption is the whole
                ' limit, not the room left.
                pValeDespensaExento = IIf(mCPT("45").Total + mPRC("45").AcumuladoMensual <= pSalarioMinimo, _
                                      mCPT("45").Total, pSalarioMinimo)
                '
                mCPT("EX49").Total = pValeDespensaExento
                mCPT("EXEN").Total += mCPT("EX49").Total
                mCPT("PGR1").Total += mCPT("45").Total - mCPT("EX49").Total
                mCONCEPTOS("49").Exento = pValeDespensaExento
                mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Voucher complement, concept 45A. It starts at 0 and is filled only when captured: Cap2 as an
    ''' amount, or Cap1 as a monthly amount prorated over projected days. The projected days are
    ''' DVIG + DVAC + SEPD + DPEND - DAUS + DIASO. The prorated figure is capped at 30 minimum wages
    ''' rounded to units, and the Total goes to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*************************************************************************************
        '*COMPLEMENTO VALES DE DESPENSA
        '*PROYECCION DE DIAS DE VALES PARA BAJAS
        'PERCEPCION     45A.	 COMPLEMENTO VALES DE DESPENSA
        '*************************************************************************************
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mPRC As CLS_COLLECTION_CONCEPTOS
        '
        Dim dDIAS_NOMINA As Double
        Dim lDIAS_PROYECTAR As Double
        Dim pMontoSal As Double
        Dim DiasFaltas As Double
        Dim pSalarioMinimo As Double
        Dim lDIAS_MES As Double
        Dim mPERIODO45A As CLS_PERIODO = mPERIODO

        Try
            mCPT = mCONCEPTOS
            mPRC = mANUALES
            mCPT("45A").Total = 0
            ' Loads the worker's basic record on the worker object before anything else; the
            ' figures below come from the concept collections.
            mTRABAJADOR.LoadKardexBasico()
            lDIAS_MES = Date.DaysInMonth( _
                        Year(mPERIODO45A.FechaInicial), Month(mPERIODO45A.FechaInicial))
            lDIAS_PROYECTAR = mCPT("DVIG").Total + mCPT("DVAC").Total + mCPT("SEPD").Total + mCPT("DPEND").Total
            lDIAS_PROYECTAR -= mCPT("DAUS").Total
            lDIAS_PROYECTAR += mCPT("DIASO").Total
            ' Proyecta faltas PEND BDF DVIG
            DiasFaltas = mPRC("DVIG").AcumuladoMensual + _
                         mPRC("DVAC").AcumuladoMensual + _
                         mPRC("SEPD").AcumuladoMensual + _
                         mPRC("DPEND").AcumuladoMensual
            DiasFaltas -= mPRC("DAUS").AcumuladoMensual
            DiasFaltas += mPRC("DIASO").AcumuladoMensual
            dDIAS_NOMINA = lDIAS_PROYECTAR + DiasFaltas
            pMontoSal = GetSalarioMinimo_(mTRABAJADOR, mPERIODO45A)
            pSalarioMinimo = pMontoSal * 30
            pSalarioMinimo = Math.Round(pSalarioMinimo, 0)
            If mCPT("45A").Capturado Then
                If mCPT("45A").Cap2 <> 0 Then
                    mCPT("45A").Total = mCPT("45A").Cap2
                Else
                    ' Example: Cap1 = 3000 with 10 projected days gives 3000 / 30 * 10 = 1000.
                    ' With a minimum wage of 100 the cap is 3000, so 1000 stands.
                    mCPT("45A").Total = mCPT("45A").Cap1 / 30 * lDIAS_PROYECTAR
                    If mCPT("45A").Total > pSalarioMinimo Then
                        mCPT("45A").Total = pSalarioMinimo
                    End If
                End If
            Else
            End If
            mCPT("PGR1").Total += mCPT("45A").Total
            mCONCEPTOS("45A").Exento = 0
            mCONCEPTOS("45A").Gravado = mCONCEPTOS("45A").Total - mCONCEPTOS("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-bank payout, concept 49Y. A capture takes the first non-zero of Cap1, Cap2 or Cap3;
    ''' otherwise the saved balance "64" is used when present. CLS_CONCEPTO is a class, since the
    ''' collection's items are assigned directly elsewhere, so writes through this local land in the
    ''' collection. No exempt or taxable total is touched here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro( _
              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '
        '****************************************************************************************************
        '* LIQUIDACION CAJA AHORRO $
        '****************************************************************************************************
        Try
            Dim constancia49Y As CLS_CONCEPTO = mCONCEPTOS("49Y")
            Dim conceptos49Y As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If constancia49Y.Capturado Then
                '
                If constancia49Y.Cap1 <> 0 Then
                    constancia49Y.Total = constancia49Y.Cap1
                ElseIf constancia49Y.Cap2 <> 0 Then
                    constancia49Y.Total = constancia49Y.Cap2
                ElseIf constancia49Y.Cap3 <> 0 Then
                    constancia49Y.Total = constancia49Y.Cap3
                Else
                    constancia49Y.Total = 0
                End If
            Else
                If Not (mSALDOS("64") Is Nothing) Then
                    constancia49Y.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-bank interest, concept 49Z: only a capture sets it, with the first non-zero of Cap1,
    ''' Cap2 or Cap3; otherwise the concept is left as it is.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja( _
                   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '
        '****************************************************************************************************
        '* LIQUIDACION INTERESES CAJA ( INFO. PARA C
        '****************************************************************************************************
        '
        Try
            Dim constancia49Z As CLS_CONCEPTO = mCONCEPTOS("49Z")
            Dim conceptos49Z As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If constancia49Z.Capturado Then
                If constancia49Z.Cap1 <> 0 Then
                    constancia49Z.Total = constancia49Z.Cap1
                ElseIf constancia49Z.Cap2 <> 0 Then
                    constancia49Z.Total = constancia49Z.Cap2
                ElseIf constancia49Z.Cap3 <> 0 Then
                    constancia49Z.Total = constancia49Z.Cap3
                Else
                    constancia49Z.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Monthly income tax for the settlement. The base is the current PGR1 plus this month's
    ''' accumulated PGR1, or a captured Cap1 of PGR1 taken as the whole base. IMP1 is the bracket
    ''' tax from table 113 and CRED the credit from table 115, each less what was already withheld
    ''' this month. A positive difference goes to deduction 51; otherwise the negative difference,
    ''' prorated by days, goes to 51A. Captures of IMP1, CRED, 51 or 51A override the computed
    ''' values in that order.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN( _
           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '************************************************************************************
        '* 51. IMPUESTO SOBRE LA RENTA $ISPT
        '* $ISPT   es impuesto quincenal
        '************************************************************************************
        Dim lDIAS_NOMINA As Double
        Dim lISPT As Double
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mPRC As CLS_COLLECTION_CONCEPTOS
        Dim tIMPUESTO113 As CLS_TABLAS_IMPUESTOS
        Dim tIMPUESTO114 As CLS_TABLAS_IMPUESTOS
        Dim tIMPUESTO115 As CLS_TABLAS_IMPUESTOS
        Dim Base As Double
        Dim IMP1 As Double
        Dim LimInferior As Double
        Dim CuotaFija As Double
        Dim Aumento As Double
        Dim Credito As Double
        Dim mPERIODO51 As CLS_PERIODO
        Dim pPeriodosRestantesAnio As Integer

        Try
            Dim mTRABAJADOR51 As CLS_TRABAJADORc = mTRABAJADOR
            mCPT = mCONCEPTOS
            mPERIODO51 = mPERIODO
            mPRC = mANUALES
            pPeriodosRestantesAnio = mPERIODO51.SecuenciasMes - mPERIODO51.SecuenciaActual + 1
            lDIAS_NOMINA = mCPT("DVIG").Total + mCPT("DVAC").Total + mCPT("SEPD").Total + mCPT("DPEND").Total
            If pPeriodosRestantesAnio <= 0 Then
                pPeriodosRestantesAnio = 1
            End If
            ' A captured PGR1 replaces the running total itself, not only the tax base, so later
            ' steps also see Cap1 in PGR1.
            If mCPT("PGR1").Capturado Then
                mCPT("PGR1").Total = mCPT("PGR1").Cap1
                Base = mCPT("PGR1").Total
            Else
                Base = mCPT("PGR1").Total + mPRC("PGR1").AcumuladoMensual
            End If
            tIMPUESTO113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base)
            tIMPUESTO114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base)
            tIMPUESTO115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base)
            If mCPT("IMP1").Capturado Then
                mCPT("IMP1").Total = mCPT("IMP1").Cap1
            Else
                LimInferior = tIMPUESTO113.LimiteInferior
                CuotaFija = tIMPUESTO113.CuotaFija
                Aumento = tIMPUESTO113.Excedente / 100
                ' Example: base 10000, lower limit 9000, excess rate 20 %, fixed fee 500: (10000 -
                ' 9000) * 0.20 + 500 = 700. With 300 already withheld this month, IMP1 = 400.
                IMP1 = (Base - LimInferior) * Aumento + CuotaFija
                mCPT("IMP1").Total = IMP1 - mPRC("IMP1").AcumuladoMensual
            End If
            If mCPT("CRED").Capturado Then
                mCPT("CRED").Total = mCPT("CRED").Cap1
            Else
                Credito = tIMPUESTO115.CuotaFija
                mCPT("CRED").Total = Credito - mPRC("CRED").AcumuladoMensual
            End If
            ' Continuing the example with a credit of 100: 400 - 100 = 300 goes to 51 and 51A
            ' becomes 0.
            lISPT = mCPT("IMP1").Total - mCPT("CRED").Total
            If lISPT > 0 Then
                mCPT("51").Total = lISPT
                mCPT("51A").Total = 0
            Else
                mCPT("51").Total = 0
                ' Prorates a negative result by payroll days over a 30-day month, keeping the
                ' sign. With IMP1 50, CRED 200 and 15 days: -150 / 30 * 15 = -75 in 51A.
                lISPT = lISPT / 30 * lDIAS_NOMINA
                mCPT("51A").Total = lISPT
            End If
            ' A captured 51 clears 51A, and a captured 51A clears 51. When both are captured the
            ' 51A check runs last and wins.
            If mCPT("51").Capturado Then
                mCPT("51").Total = mCPT("51").Cap1
                mCPT("51A").Total = 0
            End If
            If mCPT("51A").Capturado Then
                mCPT("51A").Total = mCPT("51A").Cap1
                mCPT("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher balance, concept 53: a captured Cap1, or else the Total of concept 45 with negatives
    ''' replaced by 0. It needs p_45_ValesDespensa_FIN to have run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN( _
           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '**************************************************************************
        '* SALDO A FAVOR VALES DE DESPENSA
        '**************************************************************************
        Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        '
        Try
            If mCONCEPTOS("53").Capturado Then
                mCONCEPTOS("53").Total = mCONCEPTOS("53").Cap1
            Else
                If mCONCEPTOS("45").Total < 0 Then
                    mCONCEPTOS("53").Total = 0
                Else
                    mCONCEPTOS("53").Total = mCONCEPTOS("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund return deduction, concept 54B. A capture takes the first non-zero of Cap1, Cap2
    ''' or Cap3. Without a capture and without balance "54", the concept is left as it is.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador( _
                  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '
        '****************************************************************************************************
        '* Devolución fondo de ahorro trabajador
        '****************************************************************************************************
        '
        Dim lFONDO_TRABAJADOR As Double
        Dim mACUMULADO_FONDO As Double
        Dim mACUMULADO_MES_FONDO As Double
        Dim constancia54B As CLS_CONCEPTO
        Dim mCPT As CLS_COLLECTION_CONCEPTOS

        Try
            '
            mACUMULADO_FONDO = mANUALES("54B").AcumuladoAnual
            constancia54B = mCONCEPTOS("54B")
            mCPT = mCONCEPTOS
            If constancia54B.Capturado Then
                If constancia54B.Cap1 <> 0 Then
                    constancia54B.Total = constancia54B.Cap1
                ElseIf constancia54B.Cap2 <> 0 Then
                    constancia54B.Total = constancia54B.Cap2
                ElseIf constancia54B.Cap3 <> 0 Then
                    constancia54B.Total = constancia54B.Cap3
                Else
                    constancia54B.Total = 0
                End If
            Else
                If Not (mSALDOS("54") Is Nothing) Then
                    ' Both fund balances are summed, plus the current concept 42 amount counted
                    ' twice, less what 54B has already returned this year. Balance "54A" is added
                    ' only when present.
                    constancia54B.Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + mCPT("42").Total * 2 - mACUMULADO_FONDO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues, concept 58. They start at 0 and are taken from Cap1 when captured; otherwise
    ''' they are computed only when DVIG is non-zero. And binds the three category and company
    ''' tests, and the Or adds company 005 outside branch 005 regardless of category or fee. Either
    ''' case charges the flat CuotaSindicalMonto. Other "S" workers pay 3 % of daily salary per
    ''' payroll day in company 003, or twice the flat fee less this month's 58A accumulation in
    ''' company 009.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '*****************************************************************************
        '* 58. CUOTA SINDICAL $CTASIMISM
        '*****************************************************************************
        '
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO58 As CLS_PERIODO
        Dim mTRABAJADOR58 As CLS_TRABAJADORc
        Dim mPRC As CLS_COLLECTION_CONCEPTOS
        '
        Dim mSalarioMinimo As Double

        Try
            mCPT = mCONCEPTOS
            mPERIODO58 = mPERIODO
            mTRABAJADOR58 = mTRABAJADOR
            mPRC = mANUALES
            '
            mSalarioMinimo = gPARAMS02.SalarioMinimoZona
            mCPT("58").Total = 0
            If mCPT("58").Capturado Then
                mCPT("58").Total = mCPT("58").Cap1
                '
            ElseIf mCPT("DVIG").Total <> 0 Then
                If (mTRABAJADOR58.CategoriaFactor.Trim = "S" _
                                    And gPARAMS02.CuotaSindicalMonto <> 0 _
                                    And _
                                    (mTRABAJADOR58.ClaveCompania.Trim <> "001" _
                                    And mTRABAJADOR58.ClaveCompania.Trim <> "002" _
                                    And mTRABAJADOR58.ClaveCompania.Trim <> "003" _
                                    And mTRABAJADOR58.ClaveCompania.Trim <> "004" _
                                    And mTRABAJADOR58.ClaveCompania.Trim <> "006" _
                                    And mTRABAJADOR58.ClaveCompania.Trim <> "012" _
                                    And mTRABAJADOR58.ClaveCompania.Trim <> "009")) _
                                    Or (mTRABAJADOR58.ClaveCompania.Trim = "005" _
                                    And mTRABAJADOR58.ClaveSucursal.Trim <> "005") Then
                    mCPT("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf mTRABAJADOR58.CategoriaFactor.Trim = "S" Then
                    If mTRABAJADOR58.ClaveCompania.Trim = "003" Then
                        ' Example: a daily salary of 400 with 15 DNOM days gives 400 * 0.03 * 15 =
                        ' 180.
                        mCPT("58").Total = mTRABAJADOR58.SueldoDiario * 0.03 * mCPT("DNOM").Total
                    End If
                    If mTRABAJADOR58.ClaveCompania.Trim = "009" And _
                       mCPT("DNOM").Total > 0 Then
                        mCPT("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mPRC("58A").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life-insurance deduction, concept 58A, only for companies 009 and 012, category "S" and at
    ''' least one payroll day. A capture takes Cap1. Otherwise the charge tops this month's
    ''' accumulation up to 69: with 40 already charged it is 29. At 69 or more the Total is left
    ''' untouched rather than set to 0.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '*****************************************************************************
        '* SEGURO DE VIDA QUINCENAL      $58A
        '*****************************************************************************
        '
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mPRC As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO58A As CLS_PERIODO
        Dim mTRABAJADOR58A As CLS_TRABAJADORc

        Try
            mCPT = mCONCEPTOS
            mPRC = mANUALES
            mPERIODO58A = mPERIODO
            mTRABAJADOR58A = mTRABAJADOR
            If mTRABAJADOR58A.ClaveCompania.Trim = "009" Or mTRABAJADOR58A.ClaveCompania.Trim = "012" Then
                If mTRABAJADOR58A.CategoriaFactor.Trim = "S" _
                    And mCPT("DNOM").Total >= 1 Then
                    If mCPT("58A").Capturado Then
                        mCPT("58A").Total = mCPT("58A").Cap1
                        '
                    ElseIf mPRC("58A").AcumuladoMensual < 69 Then
                        mCPT("58A").Total = 69 - mPRC("58A").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Other union deductions, concept 58B, with the same scope and logic as 58A but topping the
    ''' monthly accumulation up to 5: with 3 already charged it is 2.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_( _
                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '
        '***********************************************************************
        '* OTROS DESCUENTOS SINDICALES    $58B
        '***********************************************************************
        '
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mPRC As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO58B As CLS_PERIODO
        Dim mTRABAJADOR58B As CLS_TRABAJADORc

        Try
            mCPT = mCONCEPTOS
            mPRC = mANUALES
            mPERIODO58B = mPERIODO
            mTRABAJADOR58B = mTRABAJADOR
            If mTRABAJADOR58B.ClaveCompania.Trim = "009" Or mTRABAJADOR58B.ClaveCompania.Trim = "012" Then
                If mTRABAJADOR58B.CategoriaFactor.Trim = "S" _
                    And mCPT("DNOM").Total >= 1 Then
                    If mCPT("58B").Capturado Then
                        mCPT("58B").Total = mCPT("58B").Cap1
                        '
                    ElseIf mPRC("58B").AcumuladoMensual < 5 Then
                        mCPT("58B").Total = 5 - mPRC("58B").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing-insurance deduction, concept 66, charged only when concept 56 has a non-zero Total,
    ''' so 56 must be computed first. A capture takes the first non-zero of Cap1, Cap2 or Cap3.
    ''' Otherwise the policy amount is topped up against the bimonthly accumulation and becomes 0
    ''' once it is covered. ProcesarCalculoFiniquito also calls this only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '****************************************************************************
        '* 66. SEGURO DE VIVIENDA $66   $SGVIVE  E.C => 5
        '****************************************************************************
        '
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mPRC As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO66 As CLS_PERIODO
        Dim mTRABAJADOR66 As CLS_TRABAJADORc

        Try
            mTRABAJADOR66 = mTRABAJADOR
            mPERIODO66 = mPERIODO
            mCPT = mCONCEPTOS
            mPRC = mANUALES
            If mCPT("56").Total <> 0 Then
                If mCPT("66").Capturado Then
                    If mCPT("66").Cap1 <> 0 Then
                        mCPT("66").Total = mCPT("66").Cap1
                    ElseIf mCPT("66").Cap2 <> 0 Then
                        mCPT("66").Total = mCPT("66").Cap2
                    ElseIf mCPT("66").Cap3 <> 0 Then
                        mCPT("66").Total = mCPT("66").Cap3
                    Else
                        mCPT("66").Total = mCPT("66").Cap1
                    End If
                Else
                    If mPRC("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mCPT("66").Total = gPARAMS02.PolizaSeguroInfonavit - mPRC("66").AcumuladoBimestral
                    Else
                        mCPT("66").Total = 0
                    End If
                End If
            Else
                mCPT("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Credit overdraft deduction, concept 99: only a capture sets it, from Cap1. Without a capture
    ''' the existing Total is left as it is.
    ''' </summary>
    Public Function d_99_SobreGiroFin_( _
           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        '************************************************************************************************************
        '* SobreGiro CREDITO SOBRE PRESTACIONES     E.c=23   DEDUCCION $99
        '************************************************************************************************************
        '
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO99 As CLS_PERIODO
        Dim mTRABAJADOR99 As CLS_TRABAJADORc
        '
        Dim dCreditoEmpleado As Double
        Dim dSalarioMinimo As Double
        '
        Try
            mCPT = mCONCEPTOS
            mPERIODO99 = mPERIODO
            mTRABAJADOR99 = mTRABAJADOR
            If mCPT("99").Capturado Then
                mCPT("99").Total = mCPT("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sick-leave days, DINCAP. A capture takes Cap1. Otherwise the 'I' type absences in a date
    ''' window are counted, one row per day. The window is the cut-off dates when
    ''' TipoCorteIncapacidades is "A", else the period dates. When the worker's last movement falls
    ''' inside the window, counting starts from that date.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN( _
                               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************************************************************************
        '* Dias de Incapacidad General por Enfermedad - Maternidad ; E.C => 13
        Dim INCAPACIDADES() As DataRow
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDiasIncapacidad As Integer
        Dim iDIASMA As Integer
        Dim mTABLA_IMSS As DataTable
        Dim mFILTRO_IMSS As String
        '
        Dim mIncapacidades As Integer
        Dim mDiasAfectacion As Integer
        Dim mAusentismos As DataTable
        Dim mFiltro As String
        Dim mDiasAusentismos As DataRow()
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR13 As CLS_TRABAJADORc
        Dim mPERIODO13 As CLS_PERIODO
        '
        Dim mDIAS_MAX As Integer

        Try
            mTRABAJADOR13 = mTRABAJADOR
            mCPT = mCONCEPTOS
            mPERIODO13 = mPERIODO
            mDiasIncapacidad = 0
            iDIASMA = 0
            mDiasAfectacion = 0
            '
            If mCPT("DINCAP").Capturado Then
                mCPT("DINCAP").Total = mCPT("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicial = mPERIODO13.FechaCorteInicial
                    mFechaFinal = mPERIODO13.FechaCorteFinal
                Else
                    mFechaInicial = mPERIODO13.FechaInicial
                    mFechaFinal = mPERIODO13.FechaFinal
                End If
                If mTRABAJADOR13.FechaUltimoMov >= mFechaInicial _
                    And mTRABAJADOR13.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = mTRABAJADOR13.FechaUltimoMov
                End If
                mAusentismos = mTRABAJADOR13.GetAusentismos
                If Not (mAusentismos Is Nothing) Then
                    mFiltro = "(fecha_ausentismo>=#" & _
                                    Format(mFechaInicial, "MM/dd/yyyy") & "#) " & _
                                    "AND (fecha_ausentismo<=#" & _
                                    Format(mFechaFinal, "MM/dd/yyyy") & "#) " & _
                                    "AND (tipo_ausentismo IN ('I'))"
                    mDiasAusentismos = mAusentismos.Select(mFiltro)
                    mDiasAfectacion = mDiasAusentismos.Length
                End If
                mCPT("DINCAP").Total = mDiasAfectacion
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unjustified absence days, DIASF. A capture takes Cap1; otherwise they are computed only when
    ''' PagoVigencia is "NO", and for any other value the concept is left as it is. The count is the
    ''' number of rows for this worker's key in the global gdtFALTAS table. Payroll type "1" is
    ''' limited to 6 days.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '*****************************************************************************
        ' Dias de Faltas Injustificadas
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDiasFaltasInjustificadas As Integer
        Dim mFiltro As String
        Dim mDiasAusentismos As DataRow()
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR6 As CLS_TRABAJADORc
        Dim mPERIODO6 As CLS_PERIODO
        Dim mDiasQuincena As Integer

        Try
            mTRABAJADOR6 = mTRABAJADOR
            mCPT = mCONCEPTOS
            mPERIODO6 = mPERIODO
            mDiasFaltasInjustificadas = 0
            If mCPT("DIASF").Capturado Then
                mCPT("DIASF").Total = mCPT("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPERIODO6.FechaCorteInicial
                        mFechaFinal = mPERIODO6.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO6.FechaInicial
                        mFechaFinal = mPERIODO6.FechaFinal
                    End If
                    If mTRABAJADOR6.FechaUltimoMov >= mFechaInicial _
                           And mTRABAJADOR6.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR6.FechaUltimoMov
                    End If
                    mFiltro = "(cve146='" & mTRABAJADOR6.Clave.Trim & "')"
                    mDiasAusentismos = gdtFALTAS.Select(mFiltro)
                    mDiasFaltasInjustificadas = mDiasAusentismos.Length
                    If (mTRABAJADOR6.ClaveTipoNomina.Trim = "1") And (mDiasFaltasInjustificadas > 6) Then
                        mDiasFaltasInjustificadas = 6
                    End If
                    mCPT("DIASF").Cap1 = mDiasFaltasInjustificadas
                    mCPT("DIASF").Total = mDiasFaltasInjustificadas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Worked days, DVIG. A non-zero Cap1 or a capture is taken as is. With PagoConfianza, workers
    ''' not of type "SA" in a month-end period of at least 15 days are held to 15 days; otherwise
    ''' their worked days are used. Vacation days are always subtracted, and the result is floored
    ''' at 0. Example: 16 days worked and 3 of vacation give 15 - 3 = 12; 10 worked and 3 of
    ''' vacation give 7.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*****************************************************************************
        ' Dias de Vigencia
        Dim lDiasVigencia As Integer = 0
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Dim mPERIODO2 As CLS_PERIODO

        Try

            mTRABAJADOR2 = mTRABAJADOR
            mPERIODO2 = mPERIODO
            mCPT = mCONCEPTOS
            If mCPT("DVIG").Cap1 <> 0 Or mCPT("DVIG").Capturado Then
                mCPT("DVIG").Total = mCPT("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If mTRABAJADOR2.TipoTrabajador.Trim <> "SA" And mPERIODO2.IsMesFin Then
                        If mPERIODO2.Dias >= 15 And mTRABAJADOR2.DiasTrabajados > 15 Then
                            mCPT("DVIG").Total = 15 - mCPT("DVAC").Total
                        Else
                            mCPT("DVIG").Total = mTRABAJADOR2.DiasTrabajados - mCPT("DVAC").Total
                        End If
                    Else
                        mCPT("DVIG").Total = mTRABAJADOR2.DiasTrabajados - mCPT("DVAC").Total
                    End If
                Else
                    mCPT("DVIG").Total = mTRABAJADOR2.DiasTrabajados - mCPT("DVAC").Total
                End If
            End If
            If mCPT("DVIG").Total < 0 Then
                mCPT("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Absence days, DAUS: counts rows of types F, I, O, P, R, S and PE between the period cut-off
    ''' dates and subtracts them from DVIG, floored at 0, so it must run after DVIG is set. The
    ''' 23rd-to-22nd dates built first are converted from text with the current culture; the filter
    ''' itself uses FechaCorteInicial and FechaCorteFinal.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*****************************************************************************
        '* Dias de Faltas
        '*****************************************************************************
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDiasAusentismos As Integer
        Dim mFiltro As String
        Dim mDiasIncapacidades As DataRow()
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        Dim mDia_Actual As Integer
        Dim mAño_Actual As Integer
        Dim mTRABAJADOR4 As CLS_TRABAJADORc
        Dim mPERIODO4 As CLS_PERIODO
        Dim mAUSENTISMOS As DataTable

        Try
            mTRABAJADOR4 = mTRABAJADOR
            mCPT = mCONCEPTOS
            mPERIODO4 = mPERIODO
            mDia_Actual = CInt(mPERIODO4.FechaCorteFinal.Month.ToString) - 1
            mAño_Actual = mPERIODO4.FechaCorteFinal.Year.ToString
            ' January rolls back to month 12 of the previous year.
            If mDia_Actual <= 0 Then
                mDia_Actual = 12
                mAño_Actual = mAño_Actual - 1
            End If
            mFechaInicial = "23/" & mDia_Actual & "/" & mAño_Actual
            mFechaFinal = "22/" & mPERIODO4.FechaCorteFinal.Month.ToString & "/" & mPERIODO4.FechaCorteFinal.Year.ToString
            mAUSENTISMOS = mTRABAJADOR4.GetAusentismos
            If Not (mAUSENTISMOS Is Nothing) Then
                mFiltro = "(fecha_ausentismo>=#" & _
                                Format(mPERIODO4.FechaCorteInicial, "MM/dd/yyyy") & "#) " & _
                                "AND (fecha_ausentismo<=#" & _
                                Format(mPERIODO4.FechaCorteFinal, "MM/dd/yyyy") & "#) " & _
                                "AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mDiasIncapacidades = mAUSENTISMOS.Select(mFiltro)
                mDiasAusentismos = mDiasIncapacidades.Length
            End If
            mCPT("DAUS").Total = 0
            mCPT("DAUS").Total = mDiasAusentismos
            mCPT("DVIG").Total -= mCPT("DAUS").Total
            If mCPT("DVIG").Total < 0 Then
                mCPT("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net cash pay, TOTA = PERC - DEDU, rounded to whole units with the cents moved into REDO and
    ''' added to DEDU so that the totals stay balanced. Example: 1000.37 - 200 = 800.37 gives TOTA
    ''' 800, REDO 0.37 and DEDU 200.37. A net of 800.62 rounds up to 801, so REDO is -0.38 and DEDU
    ''' drops to 199.62.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*********************************************************************************
        '* NOMINA EN EFECTIVO
        '* TOTAL DE EFECTIVO:
        '* CALCULA TOTAL $TOTA = $PERC - $DEDU
        '* PERCEPCIONES $PERC
        '* DEDUCCIONES $DEDU
        '* REMANENTE COMPENSADO CON DEDUCCION SUELDO $$REDO
        '*********************************************************************************
        Dim mCPT As CLS_COLLECTION_CONCEPTOS
        '
        Dim SaldoContraImpuesto As Double
        Dim lSaldoEnEfectivo As Double

        Try
            mCPT = mCONCEPTOS
            mCPT("TOTA").Total = mCPT("PERC").Total - mCPT("DEDU").Total
            ' Math.Round without a mode rounds halves to even, so a net of 800.5 gives 800 and
            ' 801.5 gives 802.
            lSaldoEnEfectivo = Math.Round(mCPT("TOTA").Total, 0)
            '
            SaldoContraImpuesto = mCPT("TOTA").Total - lSaldoEnEfectivo
            SaldoContraImpuesto = Math.Round(SaldoContraImpuesto, 2)
            '
            mCPT("REDO").Total = SaldoContraImpuesto
            mCPT("TOTA").Total = lSaldoEnEfectivo
            mCPT("DEDU").Total += mCPT("REDO").Total
            '
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits indemnities 32, 32A and 33 into exempt and taxable parts. The shared limit is 90 DF
    ''' minimum wages per rounded year of seniority, used up in the order 32, 32A, 33. It overwrites
    ''' the Exento and Gravado set by the earlier steps, so it must run after all three. Example:
    ''' minimum 100 and 5 years give 45000. With 32 = 30000, 32A = 10000 and 33 = 12000 (sum 52000),
    ''' the exempt parts are 30000, 10000 and 5000, leaving 7000 of 33 taxable.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Dim iANTIGUEDAD As Integer
        Dim dSalarioMinimo As Double
        Dim dLimiteValorExencion As Double
        Dim dSumaIndemnizaciones20 As Double
        Dim dLegal20 As Double
        Dim mMonto20 As Double
        Dim dLegalA20 As Double
        Dim mMonto20A As Double
        Dim dLegalP33 As Double
        Dim mMonto33 As Double
        '
        Dim mExento20 As Double
        Dim mExento20A As Double
        Dim mExento33 As Double

        Try
            ' Rounds halves to even, so 2.5 years count as 2. Zero years give a limit of 0, which
            ' makes every indemnity fully taxable.
            iANTIGUEDAD = Math.Round(mTRABAJADOR.Antiguedad, 0)
            '
            dSalarioMinimo = gPARAMS02.SalarioMinimoDf
            dLimiteValorExencion = dSalarioMinimo * 90 * iANTIGUEDAD
            dSumaIndemnizaciones20 = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total
            mMonto20 = mCONCEPTOS("32").Total
            mMonto20A = mCONCEPTOS("32A").Total
            mMonto33 = mCONCEPTOS("33").Total
            '
            mExento20 = 0
            mExento20A = 0
            mExento33 = 0
            If dSumaIndemnizaciones20 > 0 Then
                If dSumaIndemnizaciones20 <= dLimiteValorExencion Then
                    mExento20 = mMonto20
                    mExento20A = mMonto20A
                    mExento33 = mMonto33
                Else
                    If mMonto20 >= dLimiteValorExencion Then
                        mExento20 = dLimiteValorExencion
                    Else
                        mExento20 = mMonto20
                        If mMonto20A >= dLimiteValorExencion - mExento20 Then
                            mExento20A = dLimiteValorExencion - mExento20
                        Else
                            mExento20A = mMonto20A
                            If mMonto33 >= dLimiteValorExencion - mExento20 - mExento20A Then
                                mExento33 = dLimiteValorExencion - mExento20 - mExento20A
                            Else
                                mExento33 = mMonto33
                            End If
                        End If
                    End If
                End If
            Else
                mExento20 = 0
                mExento20A = 0
                mExento33 = 0
            End If
            mCONCEPTOS("EX32").Total = mExento20
            mCONCEPTOS("EX32A").Total = mExento20A
            mCONCEPTOS("EX33").Total = mExento33
            mCONCEPTOS("32").Exento = mExento20
            mCONCEPTOS("32A").Exento = mExento20A
            mCONCEPTOS("33").Exento = mExento33
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole settlement for one worker against the shared collections. Day counters come
    ''' first, because every later step reads DVIG, DVAC, DNOM or DAUS. Perceptions follow in
    ''' concept order, then the indemnity exemption split, the perception, exempt and taxable
    ''' totals, tax, deductions, provisions and the final totals. Several calls go to members of the
    ''' base class. Exceptions inside the methods shown here are handled by those methods; only a
    ''' failure raised elsewhere reaches the outer Catch and stops the rest of the sequence.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito( _
       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, _
       ByVal LiqPrestamos As Boolean)
        '
        Dim iValorCapturado As Integer

        Try
            With Me
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The seventh-day count is computed only for weekly payrolls whose TipoNomina is
                ' not "6".
                If mPERIODO.Categoria.Trim = "SEMANAL" _
                    And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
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
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Overtime runs before the totals because it adds directly to PGR1 and EXEN.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Vacation pay must come before the premium: it sets DVAC and seeds concept 21,
                ' which decides the path p_21_PRIMA_VACACIONAL_FIN_ takes.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Placed after 32, 32A and 33 because it reads their Totals and replaces their
                ' Exento and Gravado.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Runs after 40B, so a captured 41C replaces 40B's amounts after 40B has already
                ' added to PGR1.
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Vouchers run after the day counters and vacation pay, since 45 reads DVIG, DNOM,
                ' SEPD and DPEND, and 45A also reads DVAC and DAUS.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Applies the remaining perceptions in settlement mode "F" before the perception,
                ' exempt and taxable totals are computed.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' Both subsidy-based settings use the settlement tax method of this class, and the
                ' voucher-projection setting uses d_51_ISPT_Proyecta. Any other value computes no
                ' income tax in this sequence.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case EnumISPTProyecta.SubsidioAlEmpleoSubsidioMensual
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case EnumISPTProyecta.ISPTProyectaValesDespensa
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case EnumISPTProyecta.SubsidioAlEmpleoSubsidioMensualFIN
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Voucher balance 53 copies concept 45, which was computed above.
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The housing credit, and the insurance at 1844 that depends on concept 56, are
                ' computed only when there are worked days.
                If mCONCEPTOS("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions are totaled again after the deductions and provisions, then
                ' deductions are totaled and the payment record is produced from them.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' Only errors not handled inside the individual methods reach this message; every step
            ' after the failing call is skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
