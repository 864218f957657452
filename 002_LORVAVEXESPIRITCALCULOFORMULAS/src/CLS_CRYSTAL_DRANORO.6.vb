' Computes payroll concepts for one worker and period by reading and writing entries of a concept
' collection keyed by concept code. A second collection supplies AcumuladoMensual values with the
' month's amounts from earlier runs. Vouchers, the net-salary adjustment and the Infonavit refund
' add their taxable parts into the PSGR and PGR1 accumulators, which the income tax method reads
' as its base, so those methods must run before d_51_ISPT_ in a calculation. Several methods count
' paid days from the DVIG, DVAC, SEPD, DPEND and DAUS concepts, each adding its own DIASO or DIASC
' term. Every method catches its own exceptions and shows them in a message box instead of passing
' them on.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports ConsoftLogic
Imports ConsoftCore
Imports System.Data

#End Region

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the food-voucher concept 45 from a captured amount or from per-company rules. It
    ''' splits the voucher into an exempt part, written to 45 Exento, 49 and EX49, and a taxable
    ''' remainder added to PSGR. When the result is zero or negative nothing is written, so 45 keeps
    ''' whatever values it already had.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miPeriodo = mPERIODO
            Dim miTrab = mTRABAJADOR
            Dim mC = mCONCEPTOS
            Dim mCA = mANUALES

            Dim vales As Double
            Dim imss_nomina As Double
            Dim imss_acumulado As Double
            Dim imss_total As Double
            Dim imss_total_acumulado As Double

            'TOTAL DE DIAS CALENDARIO TRABAJADOS 30.4
            imss_nomina = mC("DVIG").Total + mC("DVAC").Total + mC("SEPD").Total + mC("DPEND").Total
            ' Subtracting DAUS - DIASO both removes absence days and adds back DIASO days.
            ' Example: 15 in-force days, 2 DAUS and 1 DIASO give 14.
            imss_nomina -= mC("DAUS").Total - mC("DIASO").Total
            ' A worker hired inside the period is paid from the hire date through the period end,
            ' counting both ends, and this replaces the concept-based count. Example: hired on day
            ' 10 of a period ending on day 15 gives 6.
            If miTrab.FechaIngreso >= miPeriodo.FechaInicial And miTrab.FechaIngreso <= miPeriodo.FechaFinal Then imss_nomina = DateDiff(DateInterval.Day, miTrab.FechaIngreso, miPeriodo.FechaFinal) + 1
            ' Same day mix from the month's earlier runs; imss_total is used only by the month-end
            ' rules for companies 006, 002 and 003.
            imss_acumulado = mCA("DVIG").AcumuladoMensual + mCA("DVAC").AcumuladoMensual + mCA("SEPD").AcumuladoMensual + mCA("DPEND").AcumuladoMensual
            imss_acumulado -= mCA("DAUS").AcumuladoMensual - mCA("DIASO").AcumuladoMensual
            imss_total = imss_nomina + imss_acumulado


            'salario minimo dividido
            Dim SALINDIV As Double
            Dim SueldoIndividual As Double
            Dim TopeExento As Double
            'acumulados a 365 menos los 30 dias
            Dim acum_deduc_ex_ingr As Double
            Dim exento_req As Double

            ' Days in the calendar month of the period start, used as the divisor that prorates
            ' the fixed monthly amounts below.
            Dim DiasMes As Integer = DateTime.DaysInMonth(miPeriodo.FechaInicial.Year, miPeriodo.FechaInicial.Month)

            ' Daily base for the voucher cap: the UMA when concept 45 is flagged SI, otherwise the
            ' minimum wage parameter. The next lines turn it into TopeExento = base * (15 + DPEND
            ' days); base 100 with no DPEND days gives 1500.
            SueldoIndividual = IIf(mC("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) 'salario minimo mas alto del area

            'Topes Exentos anuales
            exento_req = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            'totales
            TopeExento = SueldoIndividual * (15 + mC("DPEND").Total)
            ' Exempt room for the month is 30 days of exento_req, less what EX49 already exempted
            ' in earlier runs this month. Example: exento_req 100 and 2500 already exempt leave
            ' 500; 3500 already exempt leaves 0.
            acum_deduc_ex_ingr = exento_req * 30

            'descuento incapacidades
            acum_deduc_ex_ingr = acum_deduc_ex_ingr - mCA("EX49").AcumuladoMensual
            ' The floor keeps the exempt room from going negative, so a month already past its
            ' limit makes the whole voucher taxable.
            acum_deduc_ex_ingr = IIf(acum_deduc_ex_ingr <= 0, 0, acum_deduc_ex_ingr)

            Dim exento As Double
            Dim gravado As Double

            vales = 0

            ' Captured vouchers take Cap1 as is and skip both the per-company rules and the
            ' TopeExento cap; only the monthly exempt room applies.
            If mC("45").Capturado = True Then 'IMPORTACION MANUAL

                If mC("45").Cap1 <> 0 Then
                    vales = mC("45").Cap1
                Else
                    vales = 0
                End If

                ' gravado holds the smaller of the voucher and the remaining exempt room; this is
                ' the value stored as 45's Exento below.
                If vales > acum_deduc_ex_ingr Then
                    gravado = acum_deduc_ex_ingr
                Else
                    gravado = vales
                End If
            Else

                ' Category S workers in companies outside the five listed use a per-day factor on
                ' the daily wage. The listed companies each have their own rule, and a listed
                ' company whose conditions match none of them leaves vales at 0.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                    If mTRABAJADOR.ClaveCompania.Trim <> "009" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "006" Then

                        Dim V_POR_Cada_Dia As Double
                        V_POR_Cada_Dia = gPARAMS02.ValesDespensaSp
                        ' Example: daily wage 400, 15 days and factor 0.1 give 600.
                        vales = mTRABAJADOR.SueldoDiario * imss_nomina * V_POR_Cada_Dia

                    Else

                        If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SPB" Then
                            ' Fixed monthly amount prorated by calendar days: 135 / 30 * 15 =
                            ' 67.5.
                            vales = 135 / DiasMes * imss_nomina
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SNB" Then
                            vales = 350 / DiasMes * imss_nomina
                        End If

                        ' Company 012 prorates the ValesDespensaSc parameter over the period's own
                        ' number of days.
                        If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                            ' The divisor is the period length, not the month length.
                            vales = gPARAMS02.ValesDespensaSc / miPeriodo.Dias * imss_nomina
                        End If
                        '------------------------06  Servicios
                        If mTRABAJADOR.ClaveCompania.Trim = "006" And miPeriodo.IsMesFin = True Then
                            ' At month end company 006 pays the part of a 250 monthly amount not
                            ' yet paid this month, prorated on days including earlier runs.
                            ' Example: 100 already paid, 31-day month and 31 days worked give 150.
                            Const VMensual As Double = 250
                            Dim Diferencia As Double
                            Diferencia = VMensual - mCA("45").AcumuladoMensual
                            vales = Diferencia / DiasMes * imss_total
                        End If

                        ' Company 002 pays fixed amounts only at month end. SPA needs at least 21
                        ' days in the month and SNA more than 21, so exactly 21 days pays SPA but
                        ' not SNA.
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And miPeriodo.IsMesFin = True And mTRABAJADOR.TipoFactor.Trim = "SPA" And imss_total >= 21 Then
                            vales = 440
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "002" And miPeriodo.IsMesFin = True And mTRABAJADOR.TipoFactor.Trim = "SNA" And imss_total > 21 Then
                            vales = 470
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "003" And miPeriodo.IsMesFin = True Then
                            ' 530 is prorated on the month's total days; a full 30-day month of 30
                            ' days pays 530.
                            vales = 530 / DiasMes * imss_total
                        End If

                    End If

                Else
                    ' Other categories: company 009 uses 8% of the daily wage per day, the rest
                    ' use the ValesDespensaCp factor per day.
                    If mTRABAJADOR.ClaveCompania.Trim <> "009" Then

                        Dim V_POR_Cada_Dia As Double
                        V_POR_Cada_Dia = gPARAMS02.ValesDespensaCp
                        vales = mTRABAJADOR.SueldoDiario * imss_nomina * V_POR_Cada_Dia

                    Else

                        If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                            vales = mTRABAJADOR.SueldoDiario * 0.08 * imss_nomina
                        End If

                    End If
                End If

                ' Calculated vouchers are capped at TopeExento before the exempt split, so the
                ' paid amount itself is limited, not only its exempt part.
                If vales > TopeExento Then
                    vales = TopeExento
                End If

                If vales > acum_deduc_ex_ingr Then
                    gravado = acum_deduc_ex_ingr
                Else
                    gravado = vales
                End If
            End If

            ' Example: vales 800 with 500 of exempt room stores 800 as the total, 500 as exempt in
            ' 45, 49 and EX49, and adds 300 to PSGR.
            If vales > 0 Then
                mC("45").Total = vales
                mC("45").Exento = gravado

                mC("49").Total = gravado
                mC("EX49").Total = gravado

                ' PSGR grows with +=, so running this method twice in one calculation counts the
                ' taxable part twice in the tax base.
                mC("PSGR").Total += mC("45").Total - mC("45").Exento
            End If
        Catch ex As Exception
            ' The message includes the worker key to identify which worker failed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement 45A, fully taxable, either from a captured monthly amount
    ''' prorated on days or, for company 006 category C, from 10% of the daily wage capped by a UMA
    ''' or minimum-wage base. It first zeroes 45A, so a worker matched by no rule ends with zero.
    ''' </summary>
    Public Function p_45A_ComplementoVales(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC = mCONCEPTOS
            Dim r = mTRABAJADOR
            Dim mCA = mANUALES
            Dim p = mPERIODO
            Dim w As Double

            mC("45A").Total = 0
            r.LoadKardexBasico()
            Dim imss_total As Double
            Dim imss_acumulado As Double
            Dim imss_total_acumulado As Double
            Dim DiasMes As Double = DateTime.DaysInMonth(p.FechaInicial.Year, p.FechaInicial.Month)

            ' Like the voucher day count, this one counts DIASO days.
            imss_total = mC("DVIG").Total + mC("DVAC").Total + mC("SEPD").Total + mC("DPEND").Total
            ' Removing DAUS and adding DIASO in two steps gives the same day count as the voucher
            ' method.
            imss_total -= mC("DAUS").Total
            imss_total += mC("DIASO").Total

            imss_acumulado = mCA("DVIG").AcumuladoMensual + mCA("DVAC").AcumuladoMensual + mCA("SEPD").AcumuladoMensual + mCA("DPEND").AcumuladoMensual
            imss_acumulado -= mCA("DAUS").AcumuladoMensual
            imss_acumulado += mCA("DIASO").AcumuladoMensual

            imss_total_acumulado = imss_total + imss_acumulado

            Dim UMA_Ind As Double = IIf(mC("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Cap for calculated complements: daily base times days worked.
            Dim Tope_UMA_Ind As Double = UMA_Ind * imss_total

            ' Captured Cap1 is a monthly amount. Category C prorates on a 30-day month, other
            ' categories on the calendar month. Example: Cap1 600 and 15 days give 300 for C, and
            ' about 290.32 otherwise in a 31-day month.
            If mC("45A").Capturado = True Then
                If r.ClaveCompania.Trim = "001" Or r.ClaveCompania.Trim = "004" Then
                    If r.CategoriaFactor.Trim = "C" Then
                        mC("45A").Total = mC("45A").Cap1 / 30 * imss_total
                    Else
                        mC("45A").Total = mC("45A").Cap1 / DiasMes * imss_total
                    End If
                End If

                If r.ClaveCompania.Trim = "005" And r.ClaveSucursal.Trim = "005" Then
                    If r.CategoriaFactor.Trim = "C" Then
                        mC("45A").Total = mC("45A").Cap1 / 30 * imss_total
                    Else
                        mC("45A").Total = mC("45A").Cap1 / DiasMes * imss_total
                    End If
                End If

                If r.ClaveCompania.Trim = "005" And r.ClaveSucursal.Trim = "012" Then
                    If r.CategoriaFactor.Trim = "C" Then
                        mC("45A").Total = mC("45A").Cap1 / 30 * imss_total
                    Else
                        mC("45A").Total = mC("45A").Cap1 / DiasMes * imss_total
                    End If
                End If
                'cve cantidades capturadas
                If r.ClaveCompania.Trim = "002" Or r.ClaveCompania.Trim = "003" Then
                    If r.CategoriaFactor.Trim = "C" Then
                        mC("45A").Total = mC("45A").Cap1 / 30 * imss_total
                    Else
                        mC("45A").Total = mC("45A").Cap1 / DiasMes * imss_total
                    End If
                End If

                ' Company 006 prorates a captured amount only for category S; category C stays at
                ' 0 in this branch.
                If r.ClaveCompania.Trim = "006" Then
                    If r.CategoriaFactor.Trim = "S" Then
                        mC("45A").Total = mC("45A").Cap1 / DiasMes * imss_total
                    End If
                End If
            Else
                'cve cantidades calculadas
                'tope excento fonacot
                If r.ClaveCompania.Trim = "006" Then
                    ' Calculated only for company 006 category C. Example: daily wage 500 and 15
                    ' days give 750, kept because the cap at base 100 is 1500.
                    If r.CategoriaFactor.Trim = "C" Then

                        UMA_Ind = IIf(mC("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Tope_UMA_Ind = UMA_Ind * imss_total
                        ' Math.Round with no mode rounds halves to even, so a cap of 1234.5
                        ' becomes 1234.
                        Tope_UMA_Ind = Math.Round(Tope_UMA_Ind, 0)

                        mC("45A").Total = r.SueldoDiario * 0.1 * imss_total

                        If mC("45A").Total > Tope_UMA_Ind Then
                            mC("45A").Total = Tope_UMA_Ind
                        End If

                    End If
                End If
            End If

            ' No part of 45A is exempt, and the amount is not added to PGR1 or PSGR here.
            mC("45A").Exento = 0
            mC("45A").Gravado = mC("45A").Total - mC("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the incapacity subsidy 46 only when the Subsidio_Incap parameter is nonzero. It
    ''' takes the first nonzero capture in the order Cap1, Cap2, Cap3.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            Dim r = mTRABAJADOR
            'SUBSIDIO_INCAP
            If gPARAMS02.Subsidio_Incap <> 0 Then

                If mC("46").Cap1 <> 0 Then
                    ' Cap1 is a day count paid at 40% of the daily wage: 5 days at 300 give 600.
                    ' Cap2 pays the full daily wage per day, and Cap3 is a direct amount. With all
                    ' three at zero, Total keeps its previous value.
                    mC("46").Total = r.SueldoDiario * 0.4 * mC("46").Cap1
                ElseIf mC("46").Cap2 <> 0 Then
                    mC("46").Total = r.SueldoDiario * mC("46").Cap2
                ElseIf mC("46").Cap3 <> 0 Then
                    mC("46").Total = mC("46").Cap3
                End If

                ' Parameter 1 makes the subsidy fully taxable and 2 fully exempt; any other
                ' nonzero value leaves Exento and Gravado unchanged.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    mC("46").Exento = 0
                    mC("46").Gravado = mC("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    mC("46").Exento = mC("46").Total
                    mC("46").Gravado = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the net-salary adjustment 50 from the first nonzero capture and adds it to PGR1 so the
    ''' income tax method taxes it. With no capture, the existing Total is still added.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mC As CLS_COLLECTION_CONCEPTOS

        Try
            mC = mCONCEPTOS

            If mC("50").Cap1 <> 0 Then
                mC("50").Total = mC("50").Cap1
            ElseIf mC("50").Cap2 <> 0 Then
                mC("50").Total = mC("50").Cap2
            ElseIf mC("50").Cap3 <> 0 Then
                mC("50").Total = mC("50").Cap3
            End If

            ' Because of +=, this must run once per calculation and before d_51_ISPT_ reads PGR1.
            mC("PGR1").Total += mC("50").Total
            mC("50").Exento = 0
            mC("50").Gravado = mC("50").Total - mC("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 50, applied to the Infonavit refund 56B: the first nonzero capture
    ''' becomes the Total, the whole amount is taxable, and it is added to PGR1.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC = mCONCEPTOS

            If mC("56B").Cap1 <> 0 Then
                mC("56B").Total = mC("56B").Cap1
            ElseIf mC("56B").Cap2 <> 0 Then
                mC("56B").Total = mC("56B").Cap2
            ElseIf mC("56B").Cap3 <> 0 Then
                mC("56B").Total = mC("56B").Cap3
            End If

            mC("PGR1").Total += mC("56B").Total
            mC("56B").Exento = 0
            mC("56B").Gravado = mC("56B").Total - mC("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 890Z is set, from Cap1; otherwise its Total is left as is. Nothing is added
    ''' to the tax accumulators.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim r = mTRABAJADOR
            Dim mC = mCONCEPTOS


            If mC("890Z").Capturado = True Then
                mC("890Z").Total = mC("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction counterpart of 890Z: a captured 590Z takes Cap1, and an uncaptured one is left
    ''' unchanged.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim r = mTRABAJADOR
            Dim mC = mCONCEPTOS


            If mC("590Z").Capturado = True Then
                mC("590Z").Total = mC("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B, the extra tax on annual-type income in concepts marked Reglamento 86, by an
    ''' effective-rate method. Each income's monthly share is added to the monthly salary, and the
    ''' tax difference divided by that share gives a rate. That rate is then applied to the whole
    ''' income.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CI113_s_ptu As New CLS_IMPUESTOS
        Dim CI113_c_ptu As New CLS_IMPUESTOS
        Dim CREDITO_ISPT As New CLS_IMPUESTOS

        Try
            Dim mC = mCONCEPTOS
            Dim DiasMes As Integer = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) 'Es un calculo mensual


            ' Monthly salary is always 30 daily wages, regardless of the month's length.
            Dim salario_mensual As Double = mTRABAJADOR.SueldoDiario * 30

            Dim ispt As Double

            Dim sal_ingr_gravado As Double
            Dim ingreso_gravado_ptu As Double
            Dim ptu As Double
            Dim ispt_ptu As Double
            Dim ptu_subs_empleo_mensual As Double
            Dim mPTU_NO_MENSUAL As Double
            Dim mPTU_MENSUAL As Double

            ' Both partial taxes start at zero. The baseline tax on salary alone is computed once
            ' right after and reused for each income below.
            mPTU_NO_MENSUAL = 0
            mPTU_MENSUAL = 0

            'SALARIO: DEFFINICION DE SALARIO MENSUAL SIN CONTAR SUBSIDIO PARA EL EMPLEO

            CI113_s_ptu.CalculoReglamento113SinSubsEmp_(salario_mensual) 'reglamento

            'ISR SALARIO MENSUAL
            If mC("51B").Capturado = True Then
                ' A captured 51B is used as is and skips the whole calculation.
                mC("51B").Total = mC("51B").Cap1
            Else

                If mC("08A").Reglamento = 86 Then 'PTU
                    ptu = mC("08A").Total
                    ' Monthly share of the annual income: 3650 / 365 * 30.4 = 304.
                    ptu_subs_empleo_mensual = ptu / 365 * 30.4
                    ingreso_gravado_ptu = salario_mensual + ptu_subs_empleo_mensual
                    CI113_c_ptu.CalculoReglamento113SinSubsEmp_(ingreso_gravado_ptu) 'reglamento

                    ' Example: if adding the 304 share raises the tax by 30.4, the rate is 0.1 and
                    ' the tax on 3650 is 365. The zero check avoids dividing by a zero share when
                    ' the income is zero.
                    ispt_ptu = CI113_c_ptu.ISPT - CI113_s_ptu.ISPT
                    If ptu_subs_empleo_mensual <> 0 Then
                        Dim ispt_ptu_mensual As Double = ispt_ptu / ptu_subs_empleo_mensual
                        mPTU_MENSUAL = ptu * ispt_ptu_mensual
                    Else
                        mPTU_MENSUAL = 0
                    End If

                Else
                    mPTU_MENSUAL = 0
                End If

                'ISR PRIMA VACACIONAL
                If mC("31").Reglamento = 86 Then 'PTU
                    ' Only the taxable part of the vacation premium, 31 minus its exempt EX31,
                    ' enters. The same CI113_c_ptu instance is reused, and its ISPT is read right
                    ' after each calculation.
                    ptu = mC("31").Total - mC("EX31").Total 'PRIMA VACACIONAL
                    ptu_subs_empleo_mensual = ptu / 365 * 30.4
                    ingreso_gravado_ptu = salario_mensual + ptu_subs_empleo_mensual
                    CI113_c_ptu.CalculoReglamento113SinSubsEmp_(ingreso_gravado_ptu) 'reglamento


                    ispt_ptu = CI113_c_ptu.ISPT - CI113_s_ptu.ISPT
                    If ptu_subs_empleo_mensual <> 0 Then
                        Dim ispt_ptu_mensual As Double = ispt_ptu / ptu_subs_empleo_mensual
                        mPTU_NO_MENSUAL += ptu * ispt_ptu_mensual
                    Else
                        mPTU_NO_MENSUAL += 0
                    End If

                Else
                    mPTU_NO_MENSUAL += 0
                End If

                ' 31A is taken in full, with no exempt part subtracted.
                If mC("31A").Reglamento = 86 Then 'PTU
                    ptu = mC("31A").Total 'PRIMA VACACIONAL
                    ptu_subs_empleo_mensual = ptu / 365 * 30.4
                    ingreso_gravado_ptu = salario_mensual + ptu_subs_empleo_mensual
                    CI113_c_ptu.CalculoReglamento113SinSubsEmp_(ingreso_gravado_ptu) 'reglamento


                    ispt_ptu = CI113_c_ptu.ISPT - CI113_s_ptu.ISPT
                    If ptu_subs_empleo_mensual <> 0 Then
                        Dim ispt_ptu_mensual As Double = ispt_ptu / ptu_subs_empleo_mensual
                        mPTU_NO_MENSUAL += ptu * ispt_ptu_mensual
                    Else
                        mPTU_NO_MENSUAL += 0
                    End If

                Else
                    mPTU_NO_MENSUAL += 0
                End If

                mC("51B").Total = mPTU_NO_MENSUAL + mPTU_MENSUAL
                ' A negative combined result is floored at zero.
                If mC("51B").Total < 0 Then mC("51B").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable entry that hands the whole tax calculation to
    ''' MOD_FUNCIONES.CalculaISRNominaSegunTabla, passing the same worker, period and concepts.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the provisional income tax IMP1 and the employment credit CRED from the PGR1 and
    ''' PSGR bases, then nets them into tax withheld in 51 or credit paid in 51A. At month end it
    ''' settles the whole month against amounts already charged. Mid-month it projects the income to
    ''' DiasProyecta days and charges the share for the days worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim r = mTRABAJADOR
            Dim mC = mCONCEPTOS
            Dim p = mPERIODO
            Dim mCA = mANUALES

            '*** No debe considerarse el subsidio cuando hay dias de incapacidad
            Dim imss_total As Double
            Dim imss_acumulado As Double
            Dim imss_total_acumulado As Double
            Dim ISR_ajusteSubsidio As Double

            Dim TablaISR As DataTable
            Dim ISR As Double
            Dim SubisdioEmpleo As Double
            Dim AjusteSubsidio As Double

            'TOTAL DE DIAS CALENDARIO TRABAJADOS 30.4
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta

            ' This day count adds DIASC and does not use DIASO, unlike the voucher methods.
            imss_total = mC("DVIG").Total + mC("SEPD").Total + mC("DPEND").Total + mC("DVAC").Total + mC("DIASC").Total
            imss_total -= mC("DAUS").Total
            imss_acumulado = mCA("DVIG").AcumuladoMensual + mCA("SEPD").AcumuladoMensual + mCA("DPEND").AcumuladoMensual + mCA("DVAC").AcumuladoMensual + mCA("DIASC").AcumuladoMensual
            imss_acumulado -= mCA("DAUS").AcumuladoMensual
            imss_total_acumulado = imss_total + imss_acumulado

            ' With no taxable income in PGR1 or PSGR, IMP1, SUBS and CRED are all zeroed.
            If mC("PGR1").Total + mC("PSGR").Total > 0 Then

                '------------------------------------------------ VALIDACIONES PARA OBTENER EL DIA HASTA EL DIA DEL PROCESO NUMERO 1-----------------------------

                Dim PGR1 As Double

                If p.IsMesFin = True Then

                    ' At month end the base is the month's whole taxable income, earlier runs plus
                    ' this one. It is 0 when no days were counted.
                    PGR1 = IIf(imss_total > 0, mCA("PGR1").AcumuladoMensual + mC("PGR1").Total + mCA("PSGR").AcumuladoMensual + mC("PSGR").Total, 0)    'PGR1 QUINCENAL

                Else
                    ' Mid-month, the income so far is scaled to a DiasProyecta-day month: 6000
                    ' over 15 days with DiasProyecta 30.4 gives 12160.
                    PGR1 = IIf(imss_total > 0, (mCA("PGR1").AcumuladoMensual + mC("PGR1").Total + mCA("PSGR").AcumuladoMensual + mC("PSGR").Total) / imss_total * DiasProyecta, 0) 'PGR1 QUINCENAL
                End If


                ' A captured PGR1 replaces both the concept total and the tax base.
                If mC("PGR1").Cap1 <> 0 Then
                    mC("PGR1").Total = mC("PGR1").Cap1
                    PGR1 = mC("PGR1").Total
                ElseIf mC("PGR1").Cap2 <> 0 Then
                    mC("PGR1").Total = mC("PGR1").Cap2
                    PGR1 = mC("PGR1").Total
                ElseIf mC("PGR1").Cap3 <> 0 Then
                    mC("PGR1").Total = mC("PGR1").Cap3
                    PGR1 = mC("PGR1").Total
                End If

                Dim _113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                Dim _114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                Dim _115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                Dim Inferior As Double
                Dim Fija As Double
                Dim Excedente As Double

                Dim PagoProvisional As Double

                Dim Anterior As Double

                Inferior = _113.LimiteInferior
                Fija = _113.CuotaFija
                Excedente = _113.Excedente / 100
                ' Table tax is the excess over the lower limit times the rate percent, plus the
                ' fixed fee. Example: PGR1 12160, lower limit 10000, rate 20 and fee 500 give 932.
                PagoProvisional = ((PGR1 - Inferior) * (Excedente)) + Fija

                If p.IsMesFin = True Then
                    ' Month end charges the monthly tax less the IMP1 already charged this month.
                    ' Mid-month charges the projected tax's share for the days worked, e.g. 1500 /
                    ' 30.4 * 15 ≈ 740.13.
                    PagoProvisional = PagoProvisional - mCA("IMP1").AcumuladoMensual
                Else
                    PagoProvisional = (PagoProvisional / DiasProyecta) * imss_total
                End If

                mC("IMP1").Total = PagoProvisional

                ' A captured IMP1 overrides the computed tax.
                If mC("IMP1").Capturado = True Then mC("IMP1").Total = mC("IMP1").Cap1

                'CREDITO AL SALARIO--------------------------


                mC("SUBS").Total = 0


                ' The credit comes from table 115's fixed fee for the same base.
                Anterior = _115.CuotaFija 'CREDITO AL SALARIO IMSS


                If p.IsMesFin = True Then
                    ' Month end removes credit already given this month and prorates over the
                    ' period's Dias, not the month's days.
                    Anterior = Anterior - mCA("CRED").AcumuladoMensual
                    Anterior = (Anterior / p.Dias) * imss_total
                Else
                    Anterior = (Anterior / DiasProyecta) * imss_total
                End If


                mC("CRED").Total = Anterior
                If mC("CRED").Capturado = True Then mC("CRED").Total = mC("CRED").Cap1
            Else
                mC("IMP1").Total = 0

                mC("SUBS").Total = 0
                mC("CRED").Total = 0
            End If

            Dim TotalSaldos As Double
            ' A positive net result is tax withheld in 51; a negative one is credit paid in 51A,
            ' stored as a negative amount. Exactly zero leaves 51 and 51A untouched.
            TotalSaldos = mC("IMP1").Total - mC("CRED").Total

            If TotalSaldos > 0 Then
                mC("51").Total = TotalSaldos
                mC("51A").Total = 0
            ElseIf TotalSaldos < 0 Then
                mC("51").Total = 0
                mC("51A").Total = TotalSaldos
            End If


            ' Month-end rule for negative tax. ImssTotal counts days this month, including earlier
            ' runs, minus absences and the absolute value of DINCAP.
            If p.IsMesFin = True And mC("PERC").Total > 0 Then
                Dim _MesPagado As Integer = DateTime.DaysInMonth(p.FechaInicial.Year, p.FechaInicial.Month)
                Dim ImssTotal As Double = 0

                ImssTotal += mC("DVIG").Total + mC("SEPD").Total + mC("DPEND").Total + mC("DVAC").Total
                ImssTotal -= mC("DAUS").Total + IIf(mC("DINCAP").Total < 0, mC("DINCAP").Total * -1, mC("DINCAP").Total)
                ImssTotal += mCA("DVIG").AcumuladoMensual + mCA("SEPD").AcumuladoMensual + mCA("DPEND").AcumuladoMensual + mCA("DVAC").AcumuladoMensual
                ImssTotal -= mCA("DAUS").AcumuladoMensual + IIf(mCA("DINCAP").AcumuladoMensual < 0, mCA("DINCAP").AcumuladoMensual * -1, mCA("DINCAP").AcumuladoMensual)

                ' With refund enabled, the negative tax becomes the positive refund 800. The
                ' credit is paid prorated as ImssTotal over the month's days and stored negative
                ' in 51A.
                If r.Aplica_Dev_ISR = True And mC("IMP1").Total < 0 Then
                    mC("800").Total = mC("IMP1").Total * -1
                    mC("51").Total = 0
                    mC("51A").Total = (mC("CRED").Total / _MesPagado) * ImssTotal * -1
                    If mC("PERC").Total <= 0 Then
                        mC("IMP1").Total = 0
                        mC("CRED").Total = 0
                        mC("800").Total = 0
                    End If
                ElseIf r.Aplica_Dev_ISR = False And mC("IMP1").Total < 0 Then
                    ' Without refund enabled, a negative tax clears IMP1, CRED, 51 and 51A.
                    mC("IMP1").Total = 0 : mC("CRED").Total = 0 : mC("51").Total = 0 : mC("51A").Total = 0
                End If
            End If

            ' A captured 51 or 51A overrides the result. 51A is checked last, so it wins when both
            ' are captured.
            If mC("51").Capturado = True Then
                mC("51").Total = mC("51").Cap1
                mC("51A").Total = 0
            End If

            If mC("51A").Capturado = True Then
                mC("51").Total = 0
                mC("51A").Total = mC("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
