' Computes payroll concept amounts for one worker and one period: grocery vouchers and their
' complement, a disability subsidy, net-salary and housing-fund adjustments, a PTU-related
' deduction and income tax withholding. Each method reads day counts and captured values
' (Cap1–Cap3, Capturado) from the period's concept collection by key, reads month-to-date totals
' from the accumulated collection and global parameters from gPARAMS02, and writes Total, Exento
' and Gravado back into that same collection instead of returning a value. Several perception
' methods add their total into PGR1, which the tax methods then read as the taxable base, so those
' methods have to run before the tax ones and only once per calculation. Each method catches its
' own errors and shows them in a message box, so values written before the failure stay in place.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Partial Public Class CLS_TORRELIX
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Grocery vouchers (concept 45): picks a captured amount or a company/category-specific
    ''' formula, caps it at a per-period limit, then moves the capped amount into exempt concept 49
    ''' and leaves the rest of 45 as taxable.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDIASNOM As Double
            Dim mANUALES_DIAS_NOM As Double
            Dim mDIAS_TOTAL As Double

            Dim mVALES_DESPENSA As Double
            Dim mVALES As Double
            Dim mEXENTO As Double

            Dim mFACTOR_VALES As Double

            Dim mDIAS As Integer

            Dim mVALES_MAX As Double
            Dim mVALES_ANUAL As Double

            With mPERIODO
                Dim mPERIODO_ As CLS_PERIODO
                mPERIODO_ = mPERIODO

                Dim mTRABAJADOR_ As CLS_TRABAJADORc
                mTRABAJADOR_ = mTRABAJADOR

                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
                mCONCEPTOS_ = mCONCEPTOS

                Dim mCONCEPTOS_MANUALES_ As CLS_COLLECTION_CONCEPTOS
                mCONCEPTOS_MANUALES_ = mANUALES


                ' Paid days for this period are vigent + vacation + SEPD + pending days, minus
                ' absences net of DIASO; e.g. 15 + 0 + 0 + 0 - (2 - 1) = 14.
                mDIASNOM = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                mDIASNOM = mDIASNOM - (mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total)

                ' A worker hired inside the period replaces the concept-based count with calendar
                ' days from hire to period end, inclusive; hired on the 10th of a period ending
                ' the 15th gives 6.
                If mTRABAJADOR_.FechaIngreso >= mPERIODO_.FechaInicial And mTRABAJADOR_.FechaIngreso <= mPERIODO_.FechaFinal Then
                    mDIASNOM = DateDiff(DateInterval.Day, mTRABAJADOR_.FechaIngreso, mPERIODO_.FechaFinal) + 1
                End If

                ' DIAS NOMINA ANUALES
                mANUALES_DIAS_NOM = mCONCEPTOS_MANUALES_("DVIG").AcumuladoMensual + mCONCEPTOS_MANUALES_("DVAC").AcumuladoMensual + mCONCEPTOS_MANUALES_("SEPD").AcumuladoMensual + mCONCEPTOS_MANUALES_("DPEND").AcumuladoMensual
                ' Same day formula applied to the month-to-date accumulated values, so month-end
                ' branches can prorate over the whole month rather than just this period.
                mANUALES_DIAS_NOM = mANUALES_DIAS_NOM - (mCONCEPTOS_MANUALES_("DAUS").AcumuladoMensual - mCONCEPTOS_MANUALES_("DIASO").AcumuladoMensual)

                mDIAS_TOTAL = mDIASNOM + mANUALES_DIAS_NOM

                ' Calendar days in the month of the period start; used as the divisor for the
                ' fixed monthly amounts below (28 to 31).
                mDIAS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The voucher cap uses the daily UMA when the worker's Aplica_Uma is "SI" and the
                ' daily minimum wage otherwise.
                mFACTOR_VALES = IIf(mTRABAJADOR_.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Cap for this period is the daily factor times 15 plus pending days; with a
                ' factor of 100 and no pending days the cap is 1500. It applies to every branch,
                ' captured or computed.
                mVALES_ANUAL = (mFACTOR_VALES) * (15 + mCONCEPTOS("DPEND").Total)

                mVALES_DESPENSA = 0
                ' A captured 45 wins over every formula; a capture with Cap1 of zero yields zero
                ' vouchers.
                If mCONCEPTOS("45").Capturado Then
                    If mCONCEPTOS("45").Cap1 <> 0 Then
                        mVALES_DESPENSA = mCONCEPTOS("45").Cap1
                    Else
                        mVALES_DESPENSA = 0
                    End If

                Else
                    ' Category "S" splits by company key; any company/type combination not matched
                    ' by a branch leaves vouchers at zero.
                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                        If mTRABAJADOR_.ClaveCompania.Trim <> "009" And _
                           mTRABAJADOR_.ClaveCompania.Trim <> "012" And _
                           mTRABAJADOR_.ClaveCompania.Trim <> "002" And _
                           mTRABAJADOR_.ClaveCompania.Trim <> "003" And _
                           mTRABAJADOR_.ClaveCompania.Trim <> "006" Then

                            mFACTOR_VALES = gPARAMS02.ValesDespensaSp

                            ' Percentage of daily salary per paid day, using the ValesDespensaSp
                            ' parameter as the rate.
                            mVALES_DESPENSA = mTRABAJADOR_.SueldoDiario * mDIASNOM * mFACTOR_VALES

                        ElseIf mTRABAJADOR_.ClaveCompania.Trim = "009" And mTRABAJADOR_.TipoFactor.Trim = "SPB" Then
                            ' Fixed monthly amount prorated by paid days; in a 30-day month with
                            ' 15 paid days this gives 135 / 30 * 15 = 67.5.
                            mVALES_DESPENSA = (135 / mDIAS * mDIASNOM)


                        ElseIf mTRABAJADOR_.ClaveCompania.Trim = "009" And mTRABAJADOR_.TipoFactor.Trim = "SNB" Then
                            mVALES_DESPENSA = (350 / mDIAS * mDIASNOM)

                        ElseIf mTRABAJADOR_.ClaveCompania.Trim = "012" Then
                            ' Divides by the period's own day count and adds DIASO back into the
                            ' days, unlike the other prorations that divide by calendar days of
                            ' the month.
                            mVALES_DESPENSA = (gPARAMS02.ValesDespensaSc / mPERIODO_.Dias) * (mDIASNOM + mCONCEPTOS("DIASO").Total)

                        ElseIf mTRABAJADOR_.ClaveCompania.Trim = "006" And mPERIODO_.IsMesFin Then
                            ' Only at month end: the remaining monthly allowance is 250 minus what
                            ' concept 45 already accumulated this month, spread over the month's
                            ' total days.
                            mVALES_MAX = 250 - mANUALES("45").AcumuladoMensual

                            mVALES_DESPENSA = ((mVALES_MAX) / mDIAS) * mDIAS_TOTAL

                        ElseIf mTRABAJADOR_.ClaveCompania.Trim = "002" And mPERIODO_.IsMesFin And mTRABAJADOR_.TipoFactor.Trim = "SPA" And mDIAS_TOTAL >= 21 Then
                            ' Fixed month-end amounts depend on factor type; "SPA" qualifies at 21
                            ' or more total days, while "SNA" needs strictly more than 21.
                            mVALES_DESPENSA = 440

                        ElseIf mTRABAJADOR_.ClaveCompania.Trim = "002" And mPERIODO_.IsMesFin And mTRABAJADOR_.TipoFactor.Trim = "SNA" And mDIAS_TOTAL > 21 Then
                            mVALES_DESPENSA = 470

                        ElseIf mTRABAJADOR_.ClaveCompania.Trim = "003" And mPERIODO_.IsMesFin Then

                            ' Month-end proration of a fixed monthly amount over all days worked
                            ' in the month, e.g. (530 / 30) * 30 = 530 for a full 30-day month.
                            mVALES_DESPENSA = (530 / mDIAS) * mDIAS_TOTAL

                        End If

                    Else

                        If mTRABAJADOR_.ClaveCompania.Trim <> "009" Then

                            ' Non-"S" categories outside company "009" use the ValesDespensaCp
                            ' rate on daily salary, counting DIASO as paid days as well.
                            mFACTOR_VALES = gPARAMS02.ValesDespensaCp


                            mVALES_DESPENSA = (mTRABAJADOR_.SueldoDiario * ((mDIASNOM) + mCONCEPTOS("DIASO").Total) * mFACTOR_VALES)

                        ElseIf mTRABAJADOR_.ClaveCompania.Trim = "009" Then

                            ' Company "009" with a non-"S" category gets 8% of daily salary per
                            ' paid day, with no DIASO added.
                            mVALES_DESPENSA = mTRABAJADOR_.SueldoDiario * 0.08 * mDIASNOM
                        End If
                    End If

                End If

                ' The cap is applied after the branch choice, so even a captured amount cannot
                ' exceed mVALES_ANUAL.
                If mVALES_DESPENSA > mVALES_ANUAL Then
                    mVALES_DESPENSA = mVALES_ANUAL
                End If

                mCONCEPTOS("45").Total = mVALES_DESPENSA

                ' Because of the cap above, Total never exceeds mVALES_ANUAL here, so concept 49
                ' receives the whole amount and the taxable part of 45 comes out zero.
                mEXENTO = IIf(mCONCEPTOS("45").Total <= mVALES_ANUAL, mCONCEPTOS("45").Total, mVALES_ANUAL)

                mCONCEPTOS("49").Total = mEXENTO
                mCONCEPTOS("49").Exento = mEXENTO

                mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - mCONCEPTOS("49").Exento

            End With
        Catch ex As Exception
            ' On failure the message includes the worker key, and concepts 45 and 49 keep whatever
            ' values were set before the exception.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher complement (concept 45A): a captured monthly amount prorated per company/branch
    ''' rule, or a computed 10% of salary for one company, then added to the taxable base PGR1 as
    ''' fully taxable.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '2010 M03      45A     COMPLEMENTO DE VALES DE DESPENSA
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS

            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            mTRABAJADOR_ = mTRABAJADOR

            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
            mANUALES_ = mANUALES

            Dim mPERIODO_ As CLS_PERIODO
            mPERIODO_ = mPERIODO

            Dim mDIAS_NOMINA As Double
            Dim mDIAS_MES As Integer
            Dim mVALES_COMPLE As Double
            Dim mVALES_MAX As Double
            Dim mDIAS_NOM_MANUALES As Double
            Dim mDIAS_TOTAL As Double

            ' Reset first so that any case not matched below leaves 45A at zero rather than a
            ' value from an earlier run.
            mCONCEPTOS_("45A").Total = 0

            mTRABAJADOR_.LoadKardexBasico()

            mDIAS_MES = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

            ' Paid days here subtract absences and add DIASO, which is the same net result as the
            ' formula used for concept 45.
            mDIAS_NOMINA = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total
            mDIAS_NOMINA = mDIAS_NOMINA - (mCONCEPTOS_("DAUS").Total)
            mDIAS_NOMINA = mDIAS_NOMINA + mCONCEPTOS_("DIASO").Total

            mDIAS_NOM_MANUALES = mANUALES_("DVIG").AcumuladoMensual + mANUALES_("DVAC").AcumuladoMensual + mANUALES_("SEPD").AcumuladoMensual + mANUALES_("DPEND").AcumuladoMensual
            mDIAS_NOM_MANUALES = mDIAS_NOM_MANUALES - (mANUALES_("DAUS").AcumuladoMensual)

            mDIAS_NOM_MANUALES = mDIAS_NOM_MANUALES + mANUALES_("DIASO").AcumuladoMensual

            mDIAS_TOTAL = mDIAS_NOMINA + mDIAS_NOM_MANUALES

            Dim mVALES_DIARIOS As Double
            ' Daily limit comes from GetSalarioMinimo_ for this worker and period; the rounded cap
            ' built from it is replaced in the computed branch below.
            mVALES_DIARIOS = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)

            mVALES_MAX = mVALES_DIARIOS * mDIAS_NOMINA
            mVALES_MAX = Math.Round(mVALES_MAX, 0)

            ' Captured amounts are monthly: category "C" prorates over 30 days and any other
            ' category over the calendar days of the month; e.g. Cap1 = 600 and 15 days gives 300
            ' for "C", or 600 / 31 * 15 ≈ 290.32 in a 31-day month otherwise.
            If mCONCEPTOS_("45A").Capturado Then
                If mTRABAJADOR_.ClaveCompania.Trim = "001" Or _
                   mTRABAJADOR_.ClaveCompania.Trim = "004" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS_("45A").Total = (mCONCEPTOS_("45A").Cap1 / 30) * mDIAS_NOMINA
                    Else
                        mCONCEPTOS_("45A").Total = (mCONCEPTOS_("45A").Cap1 / mDIAS_MES) * mDIAS_NOMINA
                    End If
                End If


                ' Company "005" is prorated only for branches "005" and "012"; other branches of
                ' that company keep 45A at zero even when captured.
                If mTRABAJADOR_.ClaveCompania.Trim = "005" And mTRABAJADOR_.ClaveSucursal.Trim = "005" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS_("45A").Total = (mCONCEPTOS_("45A").Cap1 / 30) * mDIAS_NOMINA
                    Else
                        mCONCEPTOS_("45A").Total = (mCONCEPTOS_("45A").Cap1 / mDIAS_MES) * mDIAS_NOMINA
                    End If

                End If


                If mTRABAJADOR_.ClaveCompania.Trim = "005" And mTRABAJADOR_.ClaveSucursal.Trim = "012" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS_("45A").Total = (mCONCEPTOS_("45A").Cap1 / 30) * mDIAS_NOMINA
                    Else
                        mCONCEPTOS_("45A").Total = (mCONCEPTOS_("45A").Cap1 / mDIAS_MES) * mDIAS_NOMINA
                    End If
                End If

                If mTRABAJADOR_.ClaveCompania.Trim = "002" Or mTRABAJADOR_.ClaveCompania.Trim = "003" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS_("45A").Total = (mCONCEPTOS_("45A").Cap1 / 30) * mDIAS_NOMINA
                    Else
                        mCONCEPTOS_("45A").Total = (mCONCEPTOS_("45A").Cap1 / mDIAS_MES) * mDIAS_NOMINA

                    End If
                End If

                ' For company "006" a captured amount is used only for category "S"; a "C" worker
                ' there gets zero when captured.
                If mTRABAJADOR_.ClaveCompania.Trim = "006" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                        mCONCEPTOS_("45A").Total = (mCONCEPTOS_("45A").Cap1 / mDIAS_MES) * mDIAS_NOMINA
                    End If
                End If

            Else
                ' Without a capture, only company "006" category "C" computes a value; every other
                ' worker keeps the zero set at the start.
                If mTRABAJADOR_.ClaveCompania.Trim = "006" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then

                        mVALES_DIARIOS = gPARAMS02.SalarioMinimoDf
                        mVALES_MAX = mVALES_DIARIOS * mDIAS_NOMINA
                        mVALES_MAX = Math.Round(mVALES_MAX, 0)
                        ' 10% of daily salary per paid day, capped at the daily minimum wage times
                        ' paid days rounded to whole units; e.g. salary 500 over 15 days gives
                        ' 750, capped by a minimum of 45 * 15 = 675.
                        mCONCEPTOS_("45A").Total = (mTRABAJADOR_.SueldoDiario * 0.1) * mDIAS_NOMINA
                        If mCONCEPTOS_("45A").Total > mVALES_MAX Then
                            mCONCEPTOS_("45A").Total = mVALES_MAX
                        End If
                    End If

                End If

            End If

            ' Adding into PGR1 is what puts 45A into the tax base; running this method twice in
            ' one calculation would add it twice.
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("45A").Total
            ' The complement is treated as fully taxable, so Gravado always equals Total.
            mCONCEPTOS_("45A").Exento = 0
            mCONCEPTOS_("45A").Gravado = mCONCEPTOS_("45A").Total - mCONCEPTOS_("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Disability subsidy (concept 46): computed only when the Subsidio_Incap parameter is nonzero,
    ''' and that parameter also decides whether the amount is taxable or exempt.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '2010 06    46       SUBSIDIO POR INCAPACIDADES.
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS

            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            mTRABAJADOR_ = mTRABAJADOR

            ' With the parameter at zero nothing is written, so Total, Exento and Gravado keep
            ' their prior values.
            If gPARAMS02.Subsidio_Incap <> 0 Then
                ' The first nonzero capture decides the formula: Cap1 is days paid at 40% of daily
                ' salary, Cap2 is days at full daily salary, Cap3 is a fixed amount; e.g. Cap1 = 3
                ' with salary 200 gives 240.
                If mCONCEPTOS_("46").Cap1 <> 0 Then

                    mCONCEPTOS_("46").Total = mTRABAJADOR_.SueldoDiario * 0.4 * mCONCEPTOS_("46").Cap1

                ElseIf mCONCEPTOS_("46").Cap2 <> 0 Then

                    mCONCEPTOS_("46").Total = mTRABAJADOR_.SueldoDiario * mCONCEPTOS_("46").Cap2

                ElseIf mCONCEPTOS_("46").Cap3 <> 0 Then
                    mCONCEPTOS_("46").Total = mCONCEPTOS_("46").Cap3
                End If

                ' Parameter value 1 makes the whole subsidy taxable; any other nonzero value makes
                ' it all exempt. The amount is not added to PGR1 here.
                mCONCEPTOS_("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONCEPTOS_("46").Total)
                mCONCEPTOS_("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCONCEPTOS_("46").Total, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net-salary adjustment (concept 50): takes the first nonzero of Cap1, Cap2, Cap3 as the
    ''' amount and adds it to the taxable base as fully taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '2010 07   50     AJUSTE A SUELDO NETO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS

            ' If all three captures are zero, Total is not overwritten, so whatever value concept
            ' 50 already held is still added to PGR1 below.
            If mCONCEPTOS_("50").Cap1 <> 0 Then
                mCONCEPTOS_("50").Total = (mCONCEPTOS_("50").Cap1)
            ElseIf mCONCEPTOS_("50").Cap2 <> 0 Then
                mCONCEPTOS_("50").Total = (mCONCEPTOS_("50").Cap2)
            ElseIf mCONCEPTOS_("50").Cap3 <> 0 Then
                mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap3
            End If

            ' Accumulating into PGR1 feeds the ISR methods; this must run before them and only
            ' once.
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("50").Total

            mCONCEPTOS_("50").Exento = 0
            mCONCEPTOS_("50").Gravado = mCONCEPTOS_("50").Total - mCONCEPTOS_("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing-fund refund (concept 56B): same first-nonzero capture rule as concept 50, added to
    ''' PGR1 and treated as entirely taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS

            ' Cap1 takes priority over Cap2, and Cap2 over Cap3; with all zero the existing Total
            ' is kept.
            If mCONCEPTOS_("56B").Cap1 <> 0 Then
                mCONCEPTOS_("56B").Total = (mCONCEPTOS_("56B").Cap1)
            ElseIf mCONCEPTOS_("56B").Cap2 <> 0 Then
                mCONCEPTOS_("56B").Total = (mCONCEPTOS_("56B").Cap2)
            ElseIf mCONCEPTOS_("56B").Cap3 <> 0 Then
                mCONCEPTOS_("56B").Total = mCONCEPTOS_("56B").Cap3
            End If

            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("56B").Total

            mCONCEPTOS_("56B").Exento = 0
            mCONCEPTOS_("56B").Gravado = mCONCEPTOS_("56B").Total - mCONCEPTOS_("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tax on PTU and related amounts (concept 51B) using the marginal-rate method: the monthly
    ''' salary tax is compared with the tax on salary plus a monthly share of the extra income, and
    ''' the resulting effective rate is applied to the full extra amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '2010 08B    51x      REGLAMENTO86_PTU_

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS

            Dim mDIAS As Integer

            Dim mSUELDO_MENSUAL As Double
            Dim mSUELDO_AJUSTE As Double

            Dim mISR As Double
            Dim mIMPUESTO As Double

            Dim mVARIACION As Double

            Dim mISR_BONO As New CLS_IMPUESTOS
            Dim mISR_SUBSIDIO As New CLS_IMPUESTOS
            Dim mISR_AJUSTE As New CLS_IMPUESTOS

            Dim mSUBSIDIO As Double
            Dim mBONOS As Double

            Dim mDIARIOS As Double
            Dim mDIAS_VAR As Double

            Dim iBONO_AJUSTE As Double
            Dim iIMPUESTO As Double

            With mPERIODO

                mDIAS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Monthly base is daily salary times a fixed 30 days, independent of the calendar
                ' days computed just above.
                mSUELDO_MENSUAL = mTRABAJADOR.SueldoDiario * 30

                mIMPUESTO = 0
                mBONOS = 0

                'NORMAL
                Call mISR_BONO.CalculoReglamento113_(mSUELDO_MENSUAL)

                ' A captured 51B bypasses the whole calculation and uses Cap1 as the amount.
                If mCONCEPTOS_("51B").Capturado Then
                    mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
                Else

                    ' Concept 08A is only taxed here when its Reglamento is 86; otherwise its
                    ' contribution is zero.
                    If mCONCEPTOS_("08A").Reglamento = 86 Then  'PTU

                        ' Monthly share of the amount is amount / 365 * 30.4; e.g. 3650 gives 304.
                        iBONO_AJUSTE = mCONCEPTOS_("08A").Total

                        'DIARIO
                        mDIARIOS = iBONO_AJUSTE / 365 * 30.4

                        mDIAS_VAR = mSUELDO_MENSUAL + mDIARIOS

                        ' Tax is recomputed on salary plus that share; the difference from the
                        ' salary-only tax divided by the share is the effective rate, so a
                        ' difference of 30.4 on 304 gives 10%, and 3650 * 0.10 = 365.
                        Call mISR_AJUSTE.CalculoReglamento113_(mDIAS_VAR)

                        mVARIACION = mISR_AJUSTE.ISPT - mISR_BONO.ISPT

                        ' The zero check avoids dividing by zero when the amount is zero, in which
                        ' case it contributes nothing.
                        If mDIARIOS <> 0 Then
                            mVARIACION = (mVARIACION / mDIARIOS)
                            mBONOS = iBONO_AJUSTE * mVARIACION
                        Else
                            mBONOS = 0
                        End If

                    Else
                        mBONOS = 0
                    End If


                    ' Concept 31 under rule 86 contributes only its part above the exempt amount
                    ' in EX31.
                    If mCONCEPTOS_("31").Reglamento = 86 Then  'SUELDOS BASE.

                        iIMPUESTO = mCONCEPTOS_("31").Total - mCONCEPTOS_("EX31").Total
                        ' Same variation method as above; mISR_AJUSTE is recalculated before ISPT
                        ' is read, and the salary-only tax in mISR_BONO is the shared baseline for
                        ' every block.
                        mDIARIOS = iIMPUESTO / 365 * 30.4

                        mDIAS_VAR = mSUELDO_MENSUAL + mDIARIOS
                        Call mISR_AJUSTE.CalculoReglamento113_(mDIAS_VAR)

                        'CALCULA LA VARIACION DEL ISR
                        mVARIACION = mISR_AJUSTE.ISPT - mISR_BONO.ISPT

                        If mDIARIOS <> 0 Then

                            mVARIACION = mVARIACION / mDIARIOS

                            mIMPUESTO += iIMPUESTO * mVARIACION
                        Else
                            mIMPUESTO += 0
                        End If

                    Else
                        mIMPUESTO += 0
                    End If

                    ' Concept 31A under rule 86 is taxed on its whole Total, with no exempt
                    ' deduction.
                    If mCONCEPTOS_("31A").Reglamento = 86 Then

                        iIMPUESTO = mCONCEPTOS_("31A").Total
                        mDIARIOS = iIMPUESTO / 365 * 30.4

                        mDIAS_VAR = mSUELDO_MENSUAL + mDIARIOS
                        Call mISR_AJUSTE.CalculoReglamento113_(mDIAS_VAR)

                        'CALCULA LA VARIACION DEL ISR
                        mVARIACION = mISR_AJUSTE.ISPT - mISR_BONO.ISPT

                        If mDIARIOS <> 0 Then

                            mVARIACION = mVARIACION / mDIARIOS

                            mIMPUESTO += iIMPUESTO * mVARIACION
                        Else
                            mIMPUESTO += 0
                        End If

                    Else
                        mIMPUESTO += 0
                    End If

                    ' Result is the sum of both contributions, floored at zero so a negative
                    ' variation never produces a negative deduction.
                    mCONCEPTOS_("51B").Total = mIMPUESTO + mBONOS

                    If mCONCEPTOS_("51B").Total < 0 Then
                        mCONCEPTOS_("51B").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Income tax from a named tax table: applies the period's table to PGR1, lets captured values
    ''' override tax and credit, and splits the net into a withholding (51H) or a negative balance
    ''' (51A).
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '
            '2010 09 A   51   IMPUESTO SOBRE LA RENTA
            '
            Dim tg01 As Double

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS

            Dim mPERIODO_ As CLS_PERIODO
            mPERIODO_ = mPERIODO

            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            mTRABAJADOR_ = mTRABAJADOR

            Dim mBASE_GRAVADO As Double

            Dim mISR As Double
            Dim mSUBSIDIO As Double

            With mTRABAJADOR_
                ' PGR1 must already hold every taxable perception added by the methods above.
                mBASE_GRAVADO = mCONCEPTOS_("PGR1").Total
                mISR = 0
                mSUBSIDIO = 0

                ' A zero or negative base skips the table lookup and leaves tax at zero.
                If mBASE_GRAVADO > 0 Then
                    mISR = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO_.Tabla_Ispt.Trim, mBASE_GRAVADO)
                End If

                If mCONCEPTOS_("IMP1").Capturado Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
                Else
                    mCONCEPTOS_("IMP1").Total = mISR
                End If

                If mCONCEPTOS_("CRED").Capturado Then
                    mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
                Else
                    ' mSUBSIDIO is never assigned a nonzero value here, so the credit is zero
                    ' unless CRED is captured.
                    mCONCEPTOS_("CRED").Total = mSUBSIDIO
                End If

                ' Positive net goes to 51H and negative net to 51A; exactly zero writes neither,
                ' leaving both at their earlier values.
                tg01 = mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total

                If tg01 > 0 Then
                    mCONCEPTOS_("51H").Total = tg01
                    mCONCEPTOS_("51A").Total = 0
                ElseIf tg01 < 0 Then
                    mCONCEPTOS_("51H").Total = 0
                    mCONCEPTOS_("51A").Total = tg01
                End If

                ' Captured 51H or 51A overrides the computed split after the fact.
                If mCONCEPTOS_("51H").Capturado Then
                    mCONCEPTOS_("51H").Total = mCONCEPTOS_("51H").Cap1
                End If

                If mCONCEPTOS_("51A").Capturado Then
                    mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Income tax by projection: scales the taxable base to a projected period (or uses the
    ''' accumulated month at month end), applies the bracket table and subsidy table, then brings
    ''' the tax and credit back to this period before netting them into 51 or 51A.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '
            '2010 09 A   51   IMPUESTO SOBRE LA RENTA
            '
            Dim tg01 As Double
            Dim tg01A As Double

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS
            Dim mCONCEPTOS_MANUALES As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_MANUALES = mANUALES

            Dim mPERIODO_ As CLS_PERIODO
            mPERIODO_ = mPERIODO

            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            mTRABAJADOR_ = mTRABAJADOR

            Dim mDIAS_NOMINA As Double
            Dim mDIAS_PROYECTO As Double
            Dim mDIAS_MANUAL As Double
            Dim mDIAS_TOTAL As Double

            Dim mMES As Double
            Dim mTOTAL_ISR As Double

            Dim mPROYECCION As Double
            Dim mBASE_GRAVADO As Double

            Dim mLIMITE_INFERIOR As Double
            Dim mCUOTA_FIJA As Double
            Dim mEXCEDENTE As Double

            Dim mISR As Double
            Dim mSUBSIDIO As Double
            Dim mISR1 As Double

            With mTRABAJADOR_
                ' Projection length in days comes from the DiasProyecta parameter and is the
                ' divisor used to scale back to this period.
                mDIAS_PROYECTO = gPARAMS02.DiasProyecta

                ' Paid days for tax include DIASC and subtract absences, without the DIASO
                ' adjustment used by the voucher methods.
                mDIAS_NOMINA = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DIASC").Total
                mDIAS_NOMINA = mDIAS_NOMINA - mCONCEPTOS_("DAUS").Total

                mDIAS_MANUAL = mCONCEPTOS_MANUALES("DVIG").AcumuladoMensual + mCONCEPTOS_MANUALES("SEPD").AcumuladoMensual + mCONCEPTOS_MANUALES("DPEND").AcumuladoMensual + mCONCEPTOS_MANUALES("DVAC").AcumuladoMensual + mCONCEPTOS_MANUALES("DIASC").AcumuladoMensual
                mDIAS_MANUAL = mDIAS_MANUAL - mCONCEPTOS_MANUALES("DAUS").AcumuladoMensual

                mDIAS_TOTAL = mDIAS_NOMINA + mDIAS_MANUAL

                ' No taxable base means tax, subsidy and credit are all forced to zero.
                If mCONCEPTOS_("PGR1").Total > 0 Then

                    If mPERIODO_.IsMesFin Then
                        ' At month end the base is the month's accumulated PGR1 plus this period,
                        ' taxed as a whole month.
                        mPROYECCION = IIf(mDIAS_NOMINA > 0, (mANUALES("PGR1").AcumuladoMensual + mCONCEPTOS_("PGR1").Total), 0)
                    Else
                        ' Mid-month, prior plus current PGR1 is scaled to the projection length;
                        ' e.g. (5000 + 5000) / 15 * 30 = 20000. Zero paid days yields a projection
                        ' of zero.
                        mPROYECCION = IIf(mDIAS_NOMINA > 0, ((mTRABAJADOR_.PGR1_anterior + mCONCEPTOS_("PGR1").Total) / mDIAS_NOMINA * mDIAS_PROYECTO), 0)
                    End If

                    ' A nonzero capture overrides both PGR1 and the projection, after the
                    ' projection has been computed.
                    If mCONCEPTOS_("PGR1").Cap1 <> 0 Then
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1
                        mPROYECCION = mCONCEPTOS_("PGR1").Total
                    ElseIf mCONCEPTOS_("PGR1").Cap2 <> 0 Then
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap2
                        mPROYECCION = mCONCEPTOS_("PGR1").Total
                    ElseIf mCONCEPTOS_("PGR1").Cap3 <> 0 Then
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap3
                        mPROYECCION = mCONCEPTOS_("PGR1").Total
                    End If

                    ' Bracket lookups use the projected amount; table 113 supplies the tax bracket
                    ' and table 115 the credit.
                    Dim mISR113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPROYECCION)
                    Dim mISR114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPROYECCION)
                    Dim mISR115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPROYECCION)

                    mLIMITE_INFERIOR = mISR113.LimiteInferior
                    mCUOTA_FIJA = mISR113.CuotaFija
                    mEXCEDENTE = mISR113.Excedente / 100

                    ' Bracket tax is (base - lower limit) * marginal percent / 100 + fixed fee;
                    ' e.g. (20000 - 15000) * 0.2 + 1500 = 2500.
                    tg01 = (mPROYECCION - mLIMITE_INFERIOR) * mEXCEDENTE + mCUOTA_FIJA

                    ' Month end subtracts tax already withheld this month; otherwise the projected
                    ' tax is prorated back to paid days, e.g. 2500 / 30 * 15 = 1250.
                    If mPERIODO_.IsMesFin Then
                        tg01 = tg01 - mANUALES("IMP1").AcumuladoMensual

                    Else

                        tg01 = tg01 / mDIAS_PROYECTO * mDIAS_NOMINA
                    End If

                    mCONCEPTOS_("IMP1").Total = tg01

                    If mCONCEPTOS_("IMP1").Capturado Then
                        mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
                    End If

                    mCONCEPTOS_("SUBS").Total = 0

                    ' The credit is table 115's fixed amount; at month end the month's credit
                    ' already given is subtracted and the rest prorated by the period's days,
                    ' mid-month it is prorated by the projection length.
                    tg01A = mISR115.CuotaFija
                    If mPERIODO_.IsMesFin Then
                        tg01A = tg01A - mANUALES("CRED").AcumuladoMensual
                        tg01A = tg01A / mPERIODO_.Dias * mDIAS_NOMINA
                    Else
                        tg01A = tg01A / mDIAS_PROYECTO * mDIAS_NOMINA
                    End If

                    mCONCEPTOS_("CRED").Total = tg01A

                    If mCONCEPTOS_("CRED").Capturado Then
                        mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
                    End If
                Else
                    mCONCEPTOS_("IMP1").Total = 0
                    mCONCEPTOS_("SUBS").Total = 0
                    mCONCEPTOS_("CRED").Total = 0
                End If

                ' Same split as the table method: positive net is withheld in 51, negative goes to
                ' 51A, zero leaves both unchanged.
                tg01 = mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total

                If tg01 > 0 Then
                    mCONCEPTOS_("51").Total = tg01
                    mCONCEPTOS_("51A").Total = 0
                ElseIf tg01 < 0 Then
                    mCONCEPTOS_("51").Total = 0
                    mCONCEPTOS_("51A").Total = tg01
                End If

                ' A captured 51 forces 51A to zero; a captured 51A is checked last and forces 51
                ' to zero, so it wins when both are captured.
                If mCONCEPTOS_("51").Capturado Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                    mCONCEPTOS_("51A").Total = 0
                End If

                If mCONCEPTOS_("51A").Capturado Then
                    mCONCEPTOS_("51").Total = 0
                    mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

End Class
