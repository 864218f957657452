' Calculates a series of payroll deduction concepts for one worker and one period. Each method
' writes the Total of entries in the concept collection it is passed, looked up by concept code.
' Most methods first check whether the concept was captured (Capturado with Cap1 to Cap3); if so,
' the captured value takes priority over any calculation. Otherwise the total is derived from
' other concept totals, the global parameters in gPARAMS02, and global DataTables of rates,
' absences, incapacities and discount ranges. Several methods read totals that other methods
' produce, so those concepts must be computed earlier in the same run.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out concept 52 from the integrated daily salary and the most recent rate row in
    ''' dbPORCIMSS. It adds five parts: a fixed part on the salary above three times the daily UMA,
    ''' a childcare part, a surplus part, a capped invalidity part, and a capped sickness part. The
    ''' result also resets 52A to 0.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim mSALARIO_MINIMO_D As Double = gPARAMS02.UMA_Diario
            Dim SMD As Double = gPARAMS02.UMA_Diario
            ' Declared Integer, so the DVIG total is rounded to a whole number of days before it
            ' is used in df below.
            Dim DV As Integer = mCONCEPTOS("DVIG").Total
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("52")
            Dim mEnfermedad As Double
            Dim mMAT As Double
            Dim mINV, mIMSS, mPRESTACIONES As Double
            Dim mDiasEnfermedad As Double

            ' A captured value wins, and the first nonzero of Cap1, Cap2, Cap3 is used. If all
            ' three are zero, the total becomes 0 rather than being calculated.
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

                ' Salaries below 1.0452 times the daily UMA get a 52 total of 0 and skip the rest
                ' of the calculation. For example, with a UMA of 100 the cutoff is 104.52, so a
                ' salary of 104 gives 0.
                If mTRABAJADOR.SueldoIntegrado < (SMD * 1.0452) Then    ' IMSS(SUELDO IMSS)
                    mCCs("52").Total = 0
                    Exit Function
                End If


                '*************************PRIMA LABORAL PIDE QUE SE PAGUE COMO SI FUERA ENERO UN ACUMULADO POR ENFERMEDAD
                mPRESTACIONES = (mCCs("DVAC").Total * mCONCEPTOS("21").Total) + mCONCEPTOS("30").Total
                mPRESTACIONES = mPRESTACIONES / 365
                mDiasEnfermedad = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / mTRABAJADOR.DiasTrabajados

                'ENFERMEDAD
                Dim mSueldoBase As Double = mTRABAJADOR.SueldoIntegrado

                ' Sorting by FECHA descending makes minfo(0) the newest rate row dated on or
                ' before now. Rows dated in the future are ignored.
                Dim minfo() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
                Dim mimssinv As Double
                Dim mrowimssinv As DataRow
                Dim mimssinvst As Double
                Dim mVivienda As Integer
                Dim mIVievienda As Integer

                If minfo.Length > 0 Then
                    mrowimssinv = minfo(0)
                    ' A null column reads as 0. If no row matches at all, every rate stays 0, so
                    ' each part below works out to 0 and the total is 0.
                    mimssinv = IIf(IsDBNull(mrowimssinv("cpt")) = False, mrowimssinv("cpt"), 0)
                    mimssinvst = IIf(IsDBNull(mrowimssinv("pdt")) = False, mrowimssinv("pdt"), 0)
                    mMAT = IIf(IsDBNull(mrowimssinv("crpt")) = False, mrowimssinv("crpt"), 0)
                    mINV = IIf(IsDBNull(mrowimssinv("ivt")) = False, mrowimssinv("ivt"), 0)
                    mEnfermedad = IIf(IsDBNull(mrowimssinv("cvt")) = False, mrowimssinv("cvt"), 0)
                    ' These two multipliers are Integer, so a fractional value in cvst or ivst is
                    ' rounded to a whole number before it is used as a salary cap.
                    mVivienda = IIf(IsDBNull(mrowimssinv("cvst")) = False, mrowimssinv("cvst"), 0)
                    mIVievienda = IIf(IsDBNull(mrowimssinv("ivst")) = False, mrowimssinv("ivst"), 0)
                End If

                'Partes Patronales

                Dim df As Integer = DV + mCCs("DPEND").Total + mCCs("DVAC").Total + mCCs("DPXP").Total
                ' df, just above, adds DVIG, DPEND, DVAC and DPXP days. The DAUS days held here
                ' count only toward the fixed, childcare and surplus parts; the invalidity and
                ' sickness parts use df alone.
                Dim df_kids As Integer = mCCs("DAUS").Total
                Dim df_infokids As Integer = mCCs("DINCAP").Total

                'APORTACION FIJA
                Dim mAportacionFija As Double = ((mSueldoBase) - (SMD * 3)) * (mimssinv / 100) * (df + df_kids)
                If mAportacionFija < 0 Then
                    mAportacionFija = 0
                End If
                'APORTACION KINDER
                Dim mGuarderia As Double = (mSueldoBase) * (mimssinvst / 100) * (df + df_kids)
                'pEXCEDENTE
                Dim mExcedenteSMD As Double = (mSueldoBase) * (mMAT / 100) * (df + df_kids)
                'Invalidez y Vida
                Dim mInvalidez As Double
                ' The base is capped at ivst times the UMA. For example, with ivst 25 and a UMA of
                ' 100, a salary of 3000 is charged as 2500, while a salary of 2000 is charged as
                ' is.
                If mTRABAJADOR.SueldoIntegrado >= (mIVievienda * SMD) Then
                    mInvalidez = SMD * mIVievienda * (mINV / 100) * df
                Else
                    mInvalidez = mTRABAJADOR.SueldoIntegrado * (mINV / 100) * df
                End If
                'Enfermedad y Maternidad
                Dim mCuotaFijaDoble As Double
                ' This uses the same cap pattern as the invalidity part, but with cvst as the
                ' multiplier and cvt as the rate.
                If mTRABAJADOR.SueldoIntegrado >= (mVivienda * SMD) Then
                    mCuotaFijaDoble = SMD * mVivienda * (mEnfermedad / 100) * df
                Else
                    mCuotaFijaDoble = mTRABAJADOR.SueldoIntegrado * (mEnfermedad / 100) * df
                End If

                If mAportacionFija < 0 Then
                    mAportacionFija = 0
                End If

                ' The total is the sum of the five parts, each already multiplied by its own day
                ' count.
                mCCs("52").Total = mAportacionFija + mGuarderia + mExcedenteSMD + mInvalidez + mCuotaFijaDoble
                mCCs("52A").Total = 0
            End If

        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed. Totals set before the failure
            ' stay as they were, and the caller carries on.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 53 mirrors concept 45. A captured nonzero Cap1 is written to both 53 and 45. A
    ''' captured zero Cap1 leaves both untouched. When not captured, 53 copies the current total of
    ''' 45, so 45 must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCCs("53").Capturado Then
                If mCCs("53").Cap1 <> 0 Then
                    mCCs("53").Total = mCCs("53").Cap1
                    mCCs("45").Total = mCCs("53").Cap1
                End If
            Else
                mCCs("53").Total = mCCs("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 54 and 54A are kept equal. A captured nonzero Cap1 sets both, and a captured zero
    ''' leaves both unchanged. Otherwise both copy the total of 42, which must already be set.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCCs("54").Capturado Then
                If mCCs("54").Cap1 <> 0 Then
                    mCCs("54").Total = mCCs("54").Cap1
                    mCCs("54A").Total = mCCs("54").Cap1
                End If
            Else
                mCCs("54").Total = mCCs("42").Total
                mCCs("54A").Total = mCCs("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept 55 takes Cap1 as is, even when it is zero. Otherwise the amount comes
    ''' from CLS_CONCEPTO.CalculaPensionAlimenticia.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            If mCCs("55").Capturado Then
                mCCs("55").Total = mCCs("55").Cap1
            Else
                mTRAB.LoadKardexBasico()
                ' The call receives the current totals of PERC, 51, 51A and 52, so those concepts
                ' must be computed before this method runs. The trailing five arguments are always
                ' passed as 0.
                mCCs("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRAB.ClaveCompania, mTRAB.Clave _
                     , mPER.TipoNomina, mPER.Clave, mCCs("PERC").Total, mCCs("51").Total, mCCs("51A").Total _
                     , mCCs("52").Total, 0, 0, 0, 0, 0)
            End If


        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out concept 56 from the worker's credit type (1 to 4) and a day count. The day count
    ''' is either proportional, after subtracting absences and incapacities since the credit start,
    ''' or taken from the period's day concepts. Credit types outside 1 to 4 leave the total
    ''' untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            '....dias del mes antes de aplicar  los días no cotizados.
            Dim mDiasMesCredito As Double
            Dim mDiasMesIncapacidad As Integer
            Dim mDiasMes As Double
            Dim mValorCredito As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mINFO_DESC_INFONAVIT() As DataRow
            Dim mINFO_DESC_INFONAVIT_ROW As DataRow
            Dim mSMGC As Double

            ' This calendar-month day count is replaced by DiasTopeInfonavit further down, before
            ' any calculation uses it.
            mDiasMes = DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month)


            mCONCEPTO = mCONCEPTOS("56")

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
                ' A movement type of 1 forces the total to 0, whatever the credit type is.
                If Not (mTRABAJADOR.Tipo_mov_infonavit = 1) Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then

                            mDiasMesCredito = mTRABAJADOR.DiasCalculoInfonavit

                            ' Dates are formatted as dd/MM/yyyy text and compared inside the
                            ' DataTable filter. Rows count from the credit start date up to the
                            ' period end date, not just within the current period.
                            Dim mstrCriterioF As String = "(cve146='" _
                                & mTRAB.Clave.Trim & "') and (fha194>='" _
                                & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") _
                                & "' and fha194<='" _
                                & Format(mPER.FechaFinal, "dd/MM/yyyy") _
                                & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim mRowsF() As DataRow
                            mRowsF = gdtFALTAS.Select(mstrCriterioF)
                            ' Each matching absence row counts as one day. Incapacity rows are
                            ' added to the same counter below.
                            mDiasMesIncapacidad = mRowsF.Length


                            Dim mstrCriterioI As String
                            mstrCriterioI = "(CLAVE_TRABAJADOR='" _
                                & mTRAB.Clave.Trim & "') and (FECHA>='" _
                                & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") _
                                & "' and FECHA<='" _
                                & Format(mPER.FechaFinal, "dd/MM/yyyy") _
                                & "') and (tipo in ('I','M','T'))"

                            mRowsF = gdtINCAPACIDADES.Select(mstrCriterioI)
                            mDiasMesIncapacidad += mRowsF.Length

                            ' For example, 30 calculation days with 2 absence rows and 3
                            ' incapacity rows leave 25 days. A result of zero or less is clamped
                            ' to 0.
                            mDiasMesCredito = mDiasMesCredito - mDiasMesIncapacidad

                            If mDiasMesCredito <= 0 Then
                                mDiasMesCredito = 0
                            End If
                        Else
                            'Laborados completos
                            mDiasMesCredito = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            ' The day sum is DVIG + DVAC + DPEND + SEPD minus DAUS. This branch
                            ' has no clamp, so heavy absence can make the count negative.
                            mDiasMesCredito = mDiasMesCredito - mCONCEPTOS("DAUS").Total
                        End If

                        mDiasMes = mTRABAJADOR.DiasTopeInfonavit

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits of types 1 and 4 granted on or before the cutoff date take
                            ' their percentage from gdtDESCUENTOsINFONAVIT. Later credits use
                            ' ValorCredito directly as the percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRAB, mPER)
                                Dim mSalarioMinComp = mTRABAJADOR.SueldoIntegrado / mSalarioMinimo
                                ' The lookup key is the salary expressed as a multiple of the
                                ' minimum wage. A row matches when Rango_inferior is strictly
                                ' below that ratio and Rango_superior is at or above it. For
                                ' example, a ratio of 3 matches a 2 to 3 range but not a 3 to 4
                                ' range.
                                mINFO_DESC_INFONAVIT = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " _
                                    & mSalarioMinComp _
                                    & " AND Rango_superior >= " _
                                    & mSalarioMinComp)

                                ' A ValorCredito of 20, 25 or 30 selects the matching column of
                                ' the first row found. Any other value is used as the percentage
                                ' itself. If no row matches, mValorCredito stays 0 and the total
                                ' becomes 0.
                                If mINFO_DESC_INFONAVIT.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        mValorCredito = mINFO_DESC_INFONAVIT(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        mValorCredito = mINFO_DESC_INFONAVIT(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        mValorCredito = mINFO_DESC_INFONAVIT(0)("30%")
                                    Else : mValorCredito = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                mValorCredito = mTRABAJADOR.ValorCredito
                            End If
                            ' The percentage is applied to salary times credit days. For example,
                            ' 20 percent, a salary of 400 and 15 days give 20 * 400 * 15 / 100 =
                            ' 1200.
                            mCONCEPTO.Total = mValorCredito * (mTRABAJADOR.SueldoIntegrado * mDiasMesCredito) / 100
                            mValorCredito = (mTRABAJADOR.SueldoIntegrado * mDiasMes) * (mValorCredito / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' ValorCredito is treated as a 30-day amount and prorated per day. For
                            ' example, 3000 over 15 days gives 3000 / 30 * 15 = 1500.
                            mCONCEPTO.Total = (mTRABAJADOR.ValorCredito / 30) * mDiasMesCredito
                            mValorCredito = mTRABAJADOR.ValorCredito
                            mValorCredito = (mValorCredito / 30) * mDiasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            mSMGC = gPARAMS02.SalarioMinimoDf
                            ' ValorCredito is a multiple of SalarioMinimoDf prorated over 30 days.
                            ' For example, 200 * 15 / 30 * 10 days gives 1000.
                            mCONCEPTO.Total = mSMGC * mTRABAJADOR.ValorCredito / 30 * mDiasMesCredito
                            mValorCredito = mSMGC * mTRABAJADOR.ValorCredito
                            mValorCredito = mValorCredito / 30 * mDiasMes
                        End If
                    End If
                Else
                    mCONCEPTO.Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This variant also writes concept 56 and follows the same branches as d_56CreditoInfonavit,
    ''' with four differences. It is gated on AplicaInfonavit instead of the credit type. Its
    ''' non-proportional days come from the period category. The day cap stays at the calendar
    ''' month. Its range lookup includes the lower bound.
    ''' </summary>
    Public Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            '....dias del mes antes de aplicar  los días no cotizados.
            Dim mDiasMesCredito As Double
            Dim mDiasMesIncapacidad As Integer
            Dim mDiasMes As Double
            Dim mValorCredito As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mINFO_DESC_INFONAVIT() As DataRow
            Dim mINFO_DESC_INFONAVIT_ROW As DataRow
            Dim mSMGC As Double

            ' Unlike d_56CreditoInfonavit, mDiasMes is never replaced by DiasTopeInfonavit here,
            ' so it keeps the number of days in the month of the period start.
            mDiasMes = DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month)


            mCONCEPTO = mCONCEPTOS("56")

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
                If Not (mTRABAJADOR.Tipo_mov_infonavit = 1) Then
                    ' If AplicaInfonavit is false, the total is left untouched rather than set to
                    ' 0.
                    If mTRABAJADOR.AplicaInfonavit Then

                        If mTRABAJADOR.InfonavitProporcional Then

                            mDiasMesCredito = mTRABAJADOR.DiasCalculoInfonavit

                            Dim mstrCriterioF As String = "(cve146='" _
                                & mTRAB.Clave.Trim & "') and (fha194>='" _
                                & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") _
                                & "' and fha194<='" _
                                & Format(mPER.FechaFinal, "dd/MM/yyyy") _
                                & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim mRowsF() As DataRow
                            mRowsF = gdtFALTAS.Select(mstrCriterioF)
                            mDiasMesIncapacidad = 0


                            Dim mstrCriterioI As String
                            mstrCriterioI = "(CLAVE_TRABAJADOR='" _
                                & mTRAB.Clave.Trim & "') and (FECHA>='" _
                                & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") _
                                & "' and FECHA<='" _
                                & Format(mPER.FechaFinal, "dd/MM/yyyy") _
                                & "') and (tipo in ('I','M','T'))"

                            mRowsF = gdtINCAPACIDADES.Select(mstrCriterioI)
                            mDiasMesIncapacidad = 0

                            mDiasMesCredito = mDiasMesCredito - mDiasMesIncapacidad

                            If mDiasMesCredito <= 0 Then
                                mDiasMesCredito = 0
                            End If
                        Else
                            ' A SEMANAL period counts as 7 credit days and QUINCENAL as 15. Any
                            ' other category uses the period's own Dias.
                            If mPER.Categoria = "SEMANAL" Then
                                mDiasMesCredito = 7
                            ElseIf mPER.Categoria = "QUINCENAL" Then
                                mDiasMesCredito = 15
                            Else
                                mDiasMesCredito = mPER.Dias
                            End If
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRAB, mPER)
                                Dim mSalarioMinComp = mTRABAJADOR.SueldoIntegrado / mSalarioMinimo
                                ' The lower bound is inclusive here, so a ratio exactly equal to
                                ' Rango_inferior matches. With ranges that share their edges, that
                                ' ratio can match two rows, and the first one returned is used.
                                mINFO_DESC_INFONAVIT = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " _
                                    & mSalarioMinComp _
                                    & " AND Rango_superior >= " _
                                    & mSalarioMinComp)

                                If mINFO_DESC_INFONAVIT.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        mValorCredito = mINFO_DESC_INFONAVIT(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        mValorCredito = mINFO_DESC_INFONAVIT(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        mValorCredito = mINFO_DESC_INFONAVIT(0)("30%")
                                    Else : mValorCredito = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                mValorCredito = mTRABAJADOR.ValorCredito
                            End If
                            mCONCEPTO.Total = mValorCredito * (mTRABAJADOR.SueldoIntegrado * mDiasMesCredito) / 100
                            mValorCredito = (mTRABAJADOR.SueldoIntegrado * mDiasMes) * (mValorCredito / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            mCONCEPTO.Total = (mTRABAJADOR.ValorCredito / 30) * mDiasMesCredito
                            mValorCredito = mTRABAJADOR.ValorCredito
                            mValorCredito = (mValorCredito / 30) * mDiasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            mSMGC = gPARAMS02.SalarioMinimoDf
                            mCONCEPTO.Total = mSMGC * mTRABAJADOR.ValorCredito / 30 * mDiasMesCredito
                            mValorCredito = mSMGC * mTRABAJADOR.ValorCredito
                            mValorCredito = mValorCredito / 30 * mDiasMes
                        End If
                    End If
                Else
                    mCONCEPTO.Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56A takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. If all
    ''' three are zero, the existing total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCCs("56A").Cap1 <> 0 Then
                mCCs("56A").Total = mCCs("56A").Cap1
            ElseIf mCCs("56A").Cap2 <> 0 Then
                mCCs("56A").Total = mCCs("56A").Cap2
            ElseIf mCCs("56A").Cap3 <> 0 Then
                mCCs("56A").Total = mCCs("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56B only changes when captured, and then takes Cap1 as is. Otherwise its total is
    ''' left alone.
    ''' </summary>
    Public Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCCs("56B").Capturado Then
                mCCs("56B").Total = mCCs("56B").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 56C follows the same rule as 56B: only a captured concept changes, taking Cap1.
    ''' </summary>
    Public Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCCs("56C").Capturado Then
                mCCs("56C").Total = mCCs("56C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is used when it is nonzero or when the concept is captured, so a captured zero gives 0.
    ''' Otherwise the first nonzero of Cap2 and Cap3 is used; if both are zero, the total is
    ''' unchanged.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCCs("57").Cap1 <> 0 Or mCCs("57").Capturado Then
                mCCs("57").Total = mCCs("57").Cap1
            ElseIf mCCs("57").Cap2 <> 0 Then
                mCCs("57").Total = mCCs("57").Cap2
            ElseIf mCCs("57").Cap3 <> 0 Then
                mCCs("57").Total = mCCs("57").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept 58 takes Cap1, or 0 when Cap1 is zero. Otherwise workers whose trimmed
    ''' CategoriaFactor is "S" get the fixed CuotaSindicalMonto, as long as that amount is nonzero.
    ''' All other workers keep their existing total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCCs("58").Capturado Then
                If mCCs("58").Cap1 <> 0 Then
                    mCCs("58").Total = mCCs("58").Cap1
                Else
                    mCCs("58").Total = 0
                End If

            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                mCCs("58").Total = gPARAMS02.CuotaSindicalMonto
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept 58A takes Cap1, or 0 when Cap1 is zero. Otherwise the fixed
    ''' InscripcionSindical amount is charged only when three conditions all hold. The last movement
    ''' must be "A" in any letter case. The worker type must be SA or SB. The movement date must
    ''' fall within the period, or DPEND must be above 0.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mCCs("58A").Capturado Then
                If mCCs("58A").Cap1 <> 0 Then
                    mCCs("58A").Total = mCCs("58A").Cap1
                Else
                    mCCs("58A").Total = 0
                End If

            ElseIf (mTRABAJADOR.UltimoMovimiento IsNot Nothing _
                AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") _
                And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") _
                And ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial _
                                And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) _
                                   Or mCCs("DPEND").Total > 0) Then

                ' Workers who miss any of these conditions keep their existing 58A total.
                mCCs("58A").Total = gPARAMS02.InscripcionSindical
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

End Class
