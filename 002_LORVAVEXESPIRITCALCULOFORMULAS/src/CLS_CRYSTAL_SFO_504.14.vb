' Computes payroll concepts for one employee and one period by reading and writing entries, looked
' up by code, in the period's concept collection. It also uses month-to-date values from the
' annual collection and global parameters in gPARAMS02. The voucher, subsidy and adjustment
' routines set Total, Exento and Gravado, and add taxable parts into the accumulators PGR1 and
' PSGR. The tax routines then read PGR1 and PSGR to build the monthly tax base and split the net
' result between 51 and 51A. Routines that add into PGR1 or PSGR therefore need to run before
' d_51_ISPT_ in the same period for their amounts to reach the base. Every routine catches any
' exception and reports it in a message box instead of raising it to the caller.
Imports LORVAVEX.ESPIRIT.MINETRA
Imports LORVAVEX.ESPIRIT.MINETRA.Data
Imports LORVAVEX.ESPIRIT.MINETRA.Calculos
Imports LORVAVEX.ESPIRIT.MINETRA.Conversion
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Data.OleDb
Imports System.Data
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out the voucher amount for concept 45 from day counts, employee category, company key
    ''' and captured values. It caps the amount, splits it into exempt and taxable parts, and writes
    ''' the results to 45, 49, EX49 and PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS

                            Dim lDiasAplicaValeDespensa As Double
                            ' Counts the days that qualify this period as the sum of the DVIG,
                            ' DVAC, SEPD and DPEND totals.
                            lDiasAplicaValeDespensa = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            ' Takes off absences (DAUS) net of DIASO; for example 15 base days
                            ' with DAUS 2 and DIASO 1 gives 14.
                            lDiasAplicaValeDespensa = lDiasAplicaValeDespensa - (.Item("DAUS").Total - .Item("DIASO").Total)
                            ' When the hire date falls inside the period, the day count is
                            ' replaced by calendar days from hire to period end, inclusive, and
                            ' the absence adjustment above is dropped; a hire 5 days before period
                            ' end gives DateDiff 5 + 1 = 6.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                lDiasAplicaValeDespensa = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, , ) + 1
                            End If

                            Dim lDiasAplicaValeDespensaACM As Double
                            ' Builds the same day count from month-to-date accumulations of
                            ' earlier periods in the same month, so month-end branches can work on
                            ' the whole month.
                            lDiasAplicaValeDespensaACM = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            lDiasAplicaValeDespensaACM = lDiasAplicaValeDespensaACM - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)

                            Dim lDiasMesAplica As Double
                            ' Combined current plus accumulated days; only the month-end company
                            ' branches below use this.
                            lDiasMesAplica = lDiasAplicaValeDespensa + lDiasAplicaValeDespensaACM

                            Dim Total_ValesDespensa, exento_fd, Total_DiasAplica As Double
                            Dim lValorUma As Double
                            Dim cpp, lLimiteExento As Double
                            Dim lTotalDias As Integer

                            ' Calendar length of the month in which the period starts, used to
                            ' prorate fixed monthly amounts, e.g. 31 for a 31-day month.
                            lTotalDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            ' The AplicaUma flag ("SI") picks the daily UMA value, otherwise the
                            ' minimum wage parameter; this value only feeds the cap
                            ' Total_DiasAplica.
                            lValorUma = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim lValorUmaExento As Double
                            ' A separate flag, Exento_UMA, picks the daily value for the exempt
                            ' limit, so the cap and the exempt limit can use different bases.
                            lValorUmaExento = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim lDiasPendientes As Double
                            lDiasPendientes = .Item("DPEND").Total
                            ' Upper cap for computed vouchers: daily value times (15 + pending
                            ' days); with a value of 100 and DPEND 2 the cap is 1700.
                            Total_DiasAplica = lValorUma * (15 + lDiasPendientes)

                            'LIMITE_EXENTO = DIARIO_UMA * 30 - ACM(49)
                            lLimiteExento = lValorUmaExento * 30
                            ' Reduces the 30-day exempt allowance by the amount already exempted
                            ' this month under EX49; for example 100 × 30 = 3000 minus 1800 leaves
                            ' 1200.
                            lLimiteExento = lLimiteExento - (mANUALES.Item("EX49").AcumuladoMensual)
                            ' Clamps the remaining exempt limit at zero so an over-used allowance
                            ' cannot yield a negative exempt part.
                            lLimiteExento = IIf(lLimiteExento <= 0, 0, lLimiteExento)

                            Total_ValesDespensa = 0

                            ' A captured value takes the place of every formula and is not held to
                            ' the Total_DiasAplica cap; only the exempt split is applied to it.
                            If .Item("45").Capturado Then
                                ' A zero Cap1 leaves the total at 0, so nothing is written further
                                ' down.
                                If .Item("45").Cap1 <> 0 Then
                                    Total_ValesDespensa = .Item("45").Cap1
                                Else
                                    Total_ValesDespensa = 0
                                End If

                                ' Exempt part is the smaller of the amount and the remaining
                                ' limit.
                                If Total_ValesDespensa > lLimiteExento Then
                                    exento_fd = lLimiteExento
                                Else
                                    exento_fd = Total_ValesDespensa
                                End If
                            Else
                                ' Category "S" branch; other categories take the Else branch
                                ' further down.
                                If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then '<---SI ES SINDICALIZADO
                                    ' Companies outside the five listed keys use a parameter rate:
                                    ' daily wage × qualifying days × ValesDespensaSp.
                                    If mTRABAJADOR.ClaveCompania.Trim() <> "009" And mTRABAJADOR.ClaveCompania.Trim() <> "012" And mTRABAJADOR.ClaveCompania.Trim() <> "002" And mTRABAJADOR.ClaveCompania.Trim() <> "003" _
                                    And mTRABAJADOR.ClaveCompania.Trim <> "006" Then
                                        cpp = gPARAMS02.ValesDespensaSp
                                        ' E.g. daily wage 500, 14 days and a rate of 0.1 give 700.
                                        Total_ValesDespensa = mTRABAJADOR.SueldoDiario * lDiasAplicaValeDespensa * cpp
                                    Else
                                        ' For company 009 the TipoFactor picks one of two fixed
                                        ' monthly amounts, prorated by qualifying days over the
                                        ' month length; (350 / 30) × 15 = 175.
                                        If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SPB" Then
                                            Total_ValesDespensa = (135 / lTotalDias) * lDiasAplicaValeDespensa
                                        End If
                                        If mTRABAJADOR.ClaveCompania.Trim() = "009" And mTRABAJADOR.TipoFactor.Trim() = "SNB" Then
                                            Total_ValesDespensa = (350 / lTotalDias) * lDiasAplicaValeDespensa
                                        End If
                                        If mTRABAJADOR.ClaveCompania.Trim() = "012" Then
                                            ' Company 012 prorates ValesDespensaSc over the
                                            ' period's own days instead of the month, and adds the
                                            ' DIASO days back in.
                                            Total_ValesDespensa = (gPARAMS02.ValesDespensaSc / mPERIODO.Dias) * (lDiasAplicaValeDespensa + .Item("DIASO").Total)
                                        End If

                                        ' Runs only on the month-end period. It pays the part of
                                        ' 250 not yet paid under 45 this month, prorated by the
                                        ' whole month's qualifying days; with nothing accumulated
                                        ' and 31 of 31 days this gives 250.
                                        If mTRABAJADOR.ClaveCompania.Trim() = "006" And mPERIODO.IsMesFin Then
                                            Dim Dias As Double

                                            Dias = (250 - mANUALES.Item("45").AcumuladoMensual)
                                            Total_ValesDespensa = (Dias / lTotalDias) * (lDiasMesAplica)
                                        End If

                                        ' Month-end flat amounts for company 002 depend on
                                        ' TipoFactor; SPA needs at least 21 month days while SNA
                                        ' needs more than 21, so exactly 21 days pays SPA but not
                                        ' SNA.
                                        If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SPA" And lDiasMesAplica >= 21 Then
                                            Total_ValesDespensa = 440
                                        End If

                                        If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SNA" And lDiasMesAplica > 21 Then

                                            Total_ValesDespensa = 470
                                        End If
                                        ' Month-end proration over the whole month's days, e.g.
                                        ' 530 / 30 × 15 = 265.
                                        If mTRABAJADOR.ClaveCompania.Trim() = "003" And mPERIODO.IsMesFin Then
                                            Total_ValesDespensa = 530 / lTotalDias * lDiasMesAplica
                                        End If
                                    End If

                                Else
                                    '<---SI ES CONFIANZA
                                    If mTRABAJADOR.ClaveCompania.Trim() <> "009" Then
                                        ' Other categories use ValesDespensaCp over qualifying
                                        ' days plus DIASO.
                                        cpp = gPARAMS02.ValesDespensaCp
                                        Total_ValesDespensa = mTRABAJADOR.SueldoDiario * (lDiasAplicaValeDespensa + .Item("DIASO").Total) * cpp
                                    Else
                                        If mTRABAJADOR.ClaveCompania.Trim() = "009" Then
                                            ' Company 009 in this category gets 8% of the daily
                                            ' wage per qualifying day; 500 × 0.08 × 15 = 600.
                                            Total_ValesDespensa = mTRABAJADOR.SueldoDiario * 0.08 * lDiasAplicaValeDespensa
                                        End If
                                    End If

                                End If

                                ' Holds every computed amount to the cap from Total_DiasAplica. A
                                ' company and TipoFactor pair that matched no rule leaves the
                                ' amount at 0.
                                If Total_ValesDespensa > Total_DiasAplica Then
                                    Total_ValesDespensa = Total_DiasAplica
                                End If

                                ' Splits the capped amount: the exempt part is limited by what
                                ' remains of the monthly allowance.
                                If Total_ValesDespensa > lLimiteExento Then
                                    exento_fd = lLimiteExento
                                Else
                                    exento_fd = Total_ValesDespensa
                                End If
                            End If

                            ' Only a positive amount is written; a zero or negative result leaves
                            ' 45, 49, EX49 and PSGR as they were.
                            If Total_ValesDespensa > 0 Then
                                .Item("45").Total = Total_ValesDespensa
                                .Item("45").Exento = exento_fd
                                ' Mirrors the exempt part into 49 and EX49; the month-to-date EX49
                                ' value lowers the exempt limit of later periods in the same
                                ' month.
                                .Item("49").Total = exento_fd
                                .Item("EX49").Total = exento_fd
                                ' Adds the taxable part into PSGR, which d_51_ISPT_ includes in
                                ' the tax base; e.g. total 1500 with 1200 exempt adds 300.
                                .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The employee key in the message identifies which worker failed when a whole payroll
            ' is run.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 45A from a captured monthly amount prorated by qualifying days, and treats the
    ''' whole amount as taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS
                            ' Resets the total first, so a non-captured concept ends at 0 rather
                            ' than keeping an earlier value.
                            .Item("45A").Total = 0
                            mTRABAJADOR.LoadKardexBasico()

                            Dim lTotalDias As Integer
                            Dim lDiasAplicaValeDespensa, lDiasAplicaValeDespensaACM As Double
                            Dim lDiasMesAplica As Double

                            Dim Total_ValesDespensa, UMADiario As Double

                            lTotalDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            ' Unlike concept 45, this count subtracts every DAUS day and adds
                            ' every DIASO day.
                            lDiasAplicaValeDespensa = .Item("DVIG").Total + .Item("DVAC").Total + _
                            .Item("SEPD").Total + .Item("DPEND").Total
                            lDiasAplicaValeDespensa = lDiasAplicaValeDespensa - (.Item("DAUS").Total)
                            lDiasAplicaValeDespensa = lDiasAplicaValeDespensa + (.Item("DIASO").Total)


                            ' The month-to-date counterpart follows the same rule.
                            lDiasAplicaValeDespensaACM = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + _
                            mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            lDiasAplicaValeDespensaACM = lDiasAplicaValeDespensaACM - (mANUALES.Item("DAUS").AcumuladoMensual)
                            lDiasAplicaValeDespensaACM = lDiasAplicaValeDespensaACM + (mANUALES.Item("DIASO").AcumuladoMensual)


                            lDiasMesAplica = lDiasAplicaValeDespensa + lDiasAplicaValeDespensaACM

                            ' EXENTO
                            UMADiario = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Total_ValesDespensa = UMADiario * lDiasAplicaValeDespensa

                            ' Only a captured Cap1 produces an amount. Category "C" prorates over
                            ' a fixed 30-day month; the others prorate over calendar days.
                            If .Item("45A").Capturado Then
                                If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                                    .Item("45A").Total = .Item("45A").Cap1 / 30 * lDiasAplicaValeDespensa
                                Else
                                    .Item("45A").Total = .Item("45A").Cap1 / lTotalDias * lDiasAplicaValeDespensa
                                End If

                            End If

                            ' Nothing is exempt, so Gravado equals Total; this routine does not
                            ' add 45A into PGR1 or PSGR.
                            .Item("45A").Exento = 0
                            .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the incapacity subsidy for concept 46 from whichever capture is filled, then
    ''' classifies it as taxable or exempt by a global mode.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A mode of 0 turns the concept off and leaves its values untouched.
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        ' The first nonzero capture wins. Cap1 pays days at 40% of the daily wage,
                        ' Cap2 pays days at the full daily wage, and Cap3 is a direct amount; with
                        ' a 500 daily wage and Cap1 3 the total is 600.
                        If .Item("46").Cap1 <> 0 Then
                            .Item("46").Total = (mTRABAJADOR.SueldoDiario * 0.4) * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 <> 0 Then
                            .Item("46").Total = (mTRABAJADOR.SueldoDiario) * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 <> 0 Then
                            .Item("46").Total = .Item("46").Cap3
                        End If
                        ' Mode 1 makes the whole amount taxable and mode 2 makes it exempt; any
                        ' other nonzero mode leaves Exento and Gravado as they were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            .Item("46").Exento = 0
                            .Item("46").Gravado = .Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            .Item("46").Exento = .Item("46").Total
                            .Item("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes the net-salary adjustment for concept 50 from the first nonzero capture and adds it to
    ''' the taxable accumulator PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When all three captures are zero, Total keeps whatever value it already held,
                ' and that value is what gets added to PGR1.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' Adding into PGR1 here is what brings the adjustment into the tax base computed
                ' by d_51_ISPT_ or d_51_ISPT_Proyecta.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as concept 50 for concept 56B: the first nonzero capture becomes Total, is
    ''' added to PGR1, and is marked fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies a captured Cap1 into the 890Z total; without a capture the total is left unchanged,
    ''' and no accumulator is touched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("890Z").Capturado Then
                        .Item("890Z").Total = .Item("890Z").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies a captured Cap1 into the 590Z total; without a capture the total is left unchanged,
    ''' and no accumulator is touched.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("590Z").Capturado Then
                        .Item("590Z").Total = .Item("590Z").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works out extra withholding stored in 51B for annual-type payments flagged with Reglamento
    ''' 86. It does so by comparing tax on the monthly wage with and without a monthly share of each
    ''' payment.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------
        'La formula calcula concepto ficticio 51X con base en calculo de
        'promedio diario de periodo reglamento 86 (PROMEDIO DIARIO DEL PTU)
        '-------------------------------------------------------------------
        Dim lImpuestosMonto1 As New CLS_IMPUESTOS
        Dim lImpuestosPromDiario As New CLS_IMPUESTOS
        Dim lImpuestosAumentos As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim lDias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Monthly wage is taken as daily wage × 30, whatever the calendar month length.
                Dim lSueldoMensual As Double = mTRABAJADOR.SueldoDiario * 30
                Dim lSDI As Double
                Dim lMaximo As Double
                Dim lPromedioDiario As Double
                Dim lISR_Base As Double
                Dim lISR_Nvo As Double
                Dim lDiferencia As Double
                Dim lPromedio As Double
                Dim lImpuestosR113XSP As Double = 0
                Dim lImpuestosPTU As Double = 0

                ' Baseline tax on the monthly wage alone; each item's extra tax is measured
                ' against this ISPT.
                lImpuestosMonto1.CalculoReglamento113SinSubsEmp_(lSueldoMensual)

                ' A captured 51B replaces the whole calculation.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' Only an 08A flagged with Reglamento 86 contributes; otherwise its part is 0.
                    If .Item("08A").Reglamento = 86 Then 'PTU DISTRIBUIDO
                        lSDI = .Item("08A").Total
                        ' Turns the annual amount into a monthly share: amount / 365 × 30.4, so
                        ' 3650 gives 304.
                        lPromedioDiario = lSDI / 365 * 30.4
                        lISR_Base = lSueldoMensual + lPromedioDiario
                        lImpuestosPromDiario.CalculoReglamento113SinSubsEmp_(lISR_Base)
                        ' Extra tax caused by adding the monthly share to the monthly wage.
                        lDiferencia = lImpuestosPromDiario.ISPT - lImpuestosMonto1.ISPT
                        If lPromedioDiario <> 0 Then
                            ' The effective rate on the share is applied to the full amount. With
                            ' an extra tax of 30 on a share of 304 the rate is about 0.0987, which
                            ' on 3650 gives about 360. The zero check on the share avoids dividing
                            ' by zero.
                            lPromedio = lDiferencia / lPromedioDiario
                            lImpuestosPTU = lSDI * lPromedio
                        Else
                            lImpuestosPTU = 0
                        End If
                    Else
                        lImpuestosPTU = 0
                    End If

                    If .Item("31").Reglamento = 86 Then 'VACACIONES
                        ' For concept 31 only the taxable portion (Total less EX31) is used as the
                        ' amount.
                        lSDI = .Item("31").Total - .Item("EX31").Total
                        lPromedioDiario = lSDI / 365 * 30.4
                        lISR_Base = lSueldoMensual + lPromedioDiario
                        lImpuestosPromDiario.CalculoReglamento113SinSubsEmp_(lISR_Base)
                        lDiferencia = lImpuestosPromDiario.ISPT - lImpuestosMonto1.ISPT
                        If lPromedioDiario <> 0 Then
                            lPromedio = lDiferencia / lPromedioDiario
                            lImpuestosR113XSP += lSDI * lPromedio
                        Else
                            lImpuestosR113XSP += 0
                        End If
                    Else
                        lImpuestosR113XSP += 0
                    End If

                    ' Concept 31A follows the same steps as 08A, using its full total.
                    If .Item("31A").Reglamento = 86 Then 'AGUINALDO
                        lSDI = .Item("31A").Total
                        lPromedioDiario = lSDI / 365 * 30.4
                        lISR_Base = lSueldoMensual + lPromedioDiario
                        lImpuestosPromDiario.CalculoReglamento113SinSubsEmp_(lISR_Base)
                        lDiferencia = lImpuestosPromDiario.ISPT - lImpuestosMonto1.ISPT
                        If lPromedioDiario <> 0 Then
                            lPromedio = lDiferencia / lPromedioDiario
                            lImpuestosR113XSP += lSDI * lPromedio
                        Else
                            lImpuestosR113XSP += 0
                        End If
                    Else
                        lImpuestosR113XSP += 0
                    End If

                    ' Sum of the PTU part and the other item parts.
                    .Item("51B").Total = lImpuestosR113XSP + lImpuestosPTU

                    ' A negative result is clamped to 0, so this concept does not produce a
                    ' refund.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0 'ACTUALMENTE LA DEVOLUCION NO SE CONTEMPLA POR ASUNTOS DE CHECKS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Hands the whole tax calculation to CalculaISRNominaSegunTabla and only adds the error
    ''' report.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out monthly tax IMP1 and credit CRED from a base built from PGR1 and PSGR. Outside
    ''' month end the base is projected to a month and the results scaled back to the period. The
    ''' net is then split into 51 (to withhold) or 51A (negative balance), with month-end refund
    ''' handling and captured overrides last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------
        'La formula calcula concepto fiscal 51 ISR debido ISPT
        '-------------------------------------------------------------------
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS

                            Dim Lim_inf1, Cuota_fija1, PorExc1, baseimpuesto1 As Double
                            Dim maximo, porcentaje As Double
                            Dim LimiteInferior1, CuotaFija1, Excedente1 As Double
                            Dim Impuesto As DataTable
                            Dim Impuestos1, cuota_credito, AcumuladoImpuesto As Double
                            Dim cuota_op_proy, cuota_ant_proy As Double '----Variables para proyectar nomina----
                            Dim valor As Double
                            ' Number of days a month is projected to from the period's per-day
                            ' taxable income.
                            Dim proyecta As Double = gPARAMS02.DiasProyecta

                            Dim lValesDespensa As Double

                            ' Days worked this period: DVIG, SEPD, DPEND, DVAC and DIASC less
                            ' DAUS; this is the divisor and multiplier for projection.
                            lValesDespensa = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                            lValesDespensa = lValesDespensa - .Item("DAUS").Total

                            Dim lValesDespensaACM As Double
                            lValesDespensaACM = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                            lValesDespensaACM = lValesDespensaACM - mANUALES.Item("DAUS").AcumuladoMensual

                            Dim lDiasMesAplica As Double
                            lDiasMesAplica = lValesDespensa + lValesDespensaACM

                            ' With no taxable income this period, IMP1, SUBS and CRED are zeroed
                            ' in the Else branch.
                            If (.Item("PGR1").Total + .Item("PSGR").Total) > 0 Then
                                If mPERIODO.IsMesFin Then
                                    ' At month end the base is the actual month total of PGR1 and
                                    ' PSGR, earlier periods plus this one; it is 0 when the day
                                    ' count is not positive.
                                    baseimpuesto1 = IIf(lValesDespensa > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                                Else
                                    ' Before month end the month-to-date income is turned into a
                                    ' daily figure and projected to a month; 7500 over 15 days
                                    ' with 30.4 projected days gives 15200.
                                    baseimpuesto1 = IIf(lValesDespensa > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / lValesDespensa * proyecta, 0)
                                End If
                                ' A captured PGR1 replaces both the total and the base directly,
                                ' with no projection.
                                If .Item("PGR1").Cap1 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    baseimpuesto1 = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap2 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap2
                                    baseimpuesto1 = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap3 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap3
                                    baseimpuesto1 = .Item("PGR1").Total
                                End If

                                Dim impuestos113_1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseimpuesto1)
                                Dim impuestos114_1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseimpuesto1)
                                Dim impuestos115_1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseimpuesto1)

                                LimiteInferior1 = impuestos113_1.LimiteInferior
                                CuotaFija1 = impuestos113_1.CuotaFija
                                Excedente1 = impuestos113_1.Excedente / 100

                                ' Tariff formula: (base − lower limit) × excess rate + fixed fee.
                                ' For a base of 15200, a lower limit of 10000, a rate of 20% and a
                                ' fee of 1000, the tax is 2040.
                                Impuestos1 = ((baseimpuesto1 - LimiteInferior1) * Excedente1) + CuotaFija1
                                ' At month end the tax already recorded this month is subtracted.
                                ' Otherwise the projected monthly tax is scaled back to this
                                ' period's days, e.g. 2040 / 30.4 × 15 ≈ 1006.58.
                                If mPERIODO.IsMesFin Then
                                    Impuestos1 = Impuestos1 - mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    Impuestos1 = (Impuestos1 / proyecta * lValesDespensa)
                                End If
                                .Item("IMP1").Total = Impuestos1

                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                End If

                                .Item("SUBS").Total = 0

                                ' The employment credit is the fixed fee of the table returned by
                                ' GetTablaImpuestos115 for the same base.
                                cuota_credito = impuestos115_1.CuotaFija

                                ' At month end the credit already given is subtracted and the rest
                                ' is prorated by this period's days over its length; otherwise it
                                ' is scaled like the tax.
                                If mPERIODO.IsMesFin Then
                                    cuota_credito = cuota_credito - mANUALES.Item("CRED").AcumuladoMensual
                                    cuota_credito = (cuota_credito / mPERIODO.Dias) * lValesDespensa
                                Else
                                    cuota_credito = cuota_credito / proyecta * lValesDespensa
                                End If

                                .Item("CRED").Total = cuota_credito

                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                End If

                            Else
                                .Item("IMP1").Total = 0
                                .Item("SUBS").Total = 0
                                .Item("CRED").Total = 0
                            End If

                            Dim LimiteInferior, CuotaFija, Excedente, ISR, impuesto_final As Double
                            ' A positive net goes to 51 and a negative net to 51A as a negative
                            ' value; an exactly zero net leaves both as they were.
                            ISR = .Item("IMP1").Total - .Item("CRED").Total

                            If ISR > 0 Then
                                .Item("51").Total = ISR
                                .Item("51A").Total = 0
                            ElseIf ISR < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = ISR
                            End If

                            ' Month-end handling when IMP1 came out negative, counting the month's
                            ' days with DINCAP taken as an absolute value and subtracted.
                            If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                                Dim lDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                Dim ACMValesDespensa As Double = 0


                                ACMValesDespensa = ACMValesDespensa + .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total

                                ACMValesDespensa = ACMValesDespensa - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                                ACMValesDespensa = ACMValesDespensa + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                ACMValesDespensa = ACMValesDespensa - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                                ' When the employee allows tax refunds, the negative IMP1 is paid
                                ' back through 800 as a positive amount. 51A becomes the negated
                                ' credit prorated by the month's counted days over the month
                                ' length.
                                If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                                    .Item("800").Total = .Item("IMP1").Total * -1
                                    .Item("51").Total = 0
                                    'NO SE CONSIDERA LAB X DEVOLUCION DE ISR
                                    .Item("51A").Total = (.Item("CRED").Total / lDiasMes * ACMValesDespensa) * -1

                                    If .Item("PERC").Total <= 0 Then
                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("800").Total = 0
                                    End If
                                ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("51").Total = 0
                                    .Item("51A").Total = 0
                                End If

                            End If
                            ' Captured values are applied last; when both 51 and 51A are captured,
                            ' 51A is checked afterwards, so 51A is kept and 51 is set to 0.
                            If .Item("51").Capturado Then
                                .Item("51").Total = .Item("51").Cap1
                                .Item("51A").Total = 0
                            End If

                            If .Item("51A").Capturado Then
                                .Item("51").Total = 0
                                .Item("51A").Total = .Item("51A").Cap1
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    'NUEVO ISPT PROYECTADO
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------
        'La formula calcula concepto fiscal 51 ISR debido ISPT
        '-------------------------------------------------------------------
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            Dim limiteInferior, cuotaFija, excedente, impuesto, credito As Double
                            Dim baseImpuesto As Double
                            Dim sobranteSecuencia As Integer
                            Dim impuestoTablaActual, impuestoTablaAnterior As CLS_TABLAS_IMPUESTOS

                            ' Counts the pay sequences left in the month including the current
                            ' one, e.g. 4 sequences at sequence 2 gives 3. It is clamped to 1 to
                            ' avoid dividing by zero or a negative number.
                            sobranteSecuencia = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            If sobranteSecuencia <= 0 Then
                                sobranteSecuencia = 1
                            End If

                            ' A captured PGR1 is used as the whole monthly base, without
                            ' projection.
                            If .Item("PGR1").Capturado Then
                                'SI ESTA CAPTURADO EL SUELDO PROYECCION LO SUMA EN PGR1
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                baseImpuesto = .Item("PGR1").Total
                            Else
                                ' Projects the month's taxable income by assuming this period's
                                ' PGR1 repeats for every remaining sequence; 5000 × 3 + 5000
                                ' accumulated gives 20000.
                                baseImpuesto = .Item("PGR1").Total * sobranteSecuencia + mANUALES.Item("PGR1").AcumuladoMensual
                            End If

                            ' The check is on this period's PGR1, not on the base, so a zero
                            ' current income zeroes IMP1, CRED and SUBS even if earlier periods
                            ' had income.
                            If .Item("PGR1").Total > 0 Then
                                impuestoTablaActual = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseImpuesto)
                                impuestoTablaAnterior = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseImpuesto)
                                Dim creditoTablaActual As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseImpuesto)

                                If .Item("IMP1").Capturado Then 'Se captura la cuota tomando en cuenta la secuencia actual
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                Else
                                    limiteInferior = impuestoTablaActual.LimiteInferior
                                    cuotaFija = impuestoTablaActual.CuotaFija
                                    excedente = impuestoTablaActual.Excedente / 100.0
                                    impuesto = ((baseImpuesto - limiteInferior) * excedente) + cuotaFija
                                    ' Projected monthly tax less the tax already recorded in
                                    ' earlier sequences this month.
                                    .Item("IMP1").Total = (impuesto - mANUALES.Item("IMP1").AcumuladoMensual)
                                End If

                                If .Item("CRED").Capturado Then 'Se captura el crédito tomando en cuenta la secuencia actual
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                Else
                                    credito = creditoTablaActual.CuotaFija
                                    ' Credit is handled the same way: the table's fixed fee less
                                    ' the credit already given this month.
                                    .Item("CRED").Total = (credito - mANUALES.Item("CRED").AcumuladoMensual)
                                End If

                                ' The remaining tax and credit are spread evenly over the
                                ' remaining sequences, captured values included; 3000 less 800
                                ' over 3 sequences gives about 733.33.
                                .Item("IMP1").Total = .Item("IMP1").Total / sobranteSecuencia
                                .Item("CRED").Total = .Item("CRED").Total / sobranteSecuencia
                            Else
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("SUBS").Total = 0
                            End If

                            Dim ISR As Double
                            ' The net split follows the same rule as d_51_ISPT_: zero changes
                            ' neither 51 nor 51A.
                            ISR = .Item("IMP1").Total - .Item("CRED").Total

                            If ISR > 0 Then
                                .Item("51").Total = ISR
                                .Item("51A").Total = 0
                            ElseIf ISR < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = ISR
                            End If

                            ' A captured 51 takes the first nonzero capture and clears 51A.
                            If .Item("51").Capturado Then
                                If .Item("51").Cap1 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf .Item("51").Cap2 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf .Item("51").Cap3 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If
                                .Item("51A").Total = 0
                            End If

                            ' 51A is checked after 51, so when both are captured 51A wins and 51
                            ' is set to 0.
                            If .Item("51A").Capturado Then
                                If .Item("51A").Cap1 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap1
                                ElseIf .Item("51A").Cap2 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap2
                                ElseIf .Item("51A").Cap3 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap3
                                End If
                                .Item("51").Total = 0
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

End Class
