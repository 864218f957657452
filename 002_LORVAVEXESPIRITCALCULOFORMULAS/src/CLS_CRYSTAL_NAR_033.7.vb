' Computes individual payroll concepts for one worker and one period, each method reading and
' writing entries of a concept collection keyed by code strings. The current-period collection
' carries Total, Exento, Gravado and captured values (Capturado, Cap1 to Cap3), and the second
' collection supplies month-to-date figures through AcumuladoMensual. Rates, UMA and minimum wage
' come from the global gPARAMS02. Several perception methods add their taxable part into PGR1 or
' PSGR, which d_51_ISPT_ later reads as its tax base, so those methods have to run before it for
' their amounts to count. Errors are caught and shown in a message box, so a failing concept does
' not stop the caller.
Imports System.Data.SqlTypes
Imports System.Math
Imports MinetraLogic
Imports MinetraConexion


Partial Public Class CLS_CRYSTAL_NAR_033
    Implements ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Works out the grocery voucher (concept 45) from paid days and splits it into an exempt part,
    ''' capped by a monthly limit less what was already exempted this month, and a taxable remainder
    ''' added to PSGR. Nothing is written when the computed amount is zero or negative, so earlier
    ''' values of 45, 49, EX49 and PSGR stay as they were.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oACUMULADOS As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mSUMA_DERECHOS_ACTUAL As Double
            Dim mSUMA_DERECHOS_ACUMULADO As Double

            Dim mSALARIO_BASE As Double
            Dim mSALARIO_MINIMO As Double
            Dim mMONTO_EXENTO As Double
            Dim mDIAS_LIMITE As Double
            Dim mMONTO_LIMITE As Double
            Dim mMONTO_VALE_TOTAL As Double
            Dim mMONTO_VALE_PARCIAL As Double

            ' Paid days in this period are the sum of these four day concepts, less absences, plus
            ' DIASO.
            mSUMA_DERECHOS_ACTUAL = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DPEND").Total
            ' Subtracting the difference (DAUS minus DIASO) removes DAUS and adds DIASO, the same
            ' result as the two separate steps in p_45A_ComplementoVales.
            mSUMA_DERECHOS_ACTUAL -= oCONCEPTOS("DAUS").Total - oCONCEPTOS("DIASO").Total

            ' A worker hired inside the period is paid from the hire date to the period end, both
            ' days counted, replacing the sum above; hired on the 10th of a period ending on the
            ' 31st gives 22 days.
            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then mSUMA_DERECHOS_ACTUAL = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mSUMA_DERECHOS_ACUMULADO = oACUMULADOS("DVIG").AcumuladoMensual + oACUMULADOS("DVAC").AcumuladoMensual + oACUMULADOS("SEPD").AcumuladoMensual + oACUMULADOS("DPEND").AcumuladoMensual
            mSUMA_DERECHOS_ACUMULADO -= oACUMULADOS("DAUS").AcumuladoMensual - oACUMULADOS("DIASO").AcumuladoMensual

            Dim mSUMA_DERECHOS_TOTAL As Double
            mSUMA_DERECHOS_TOTAL = mSUMA_DERECHOS_ACTUAL + mSUMA_DERECHOS_ACUMULADO

            Dim GAM_ As Double
            Dim mFACTOR_VALES_DESPENSA_ As Double 'SE UTILIZA PARA PAGO DE VALES POR SEMANA

            ' Number of days in the calendar month of the period start, used to prorate the fixed
            ' monthly amounts of company 009.
            Dim mDIAS_ As Integer = DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO_.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO_.FechaInicial))

            ' The base for the overall cap follows the AplicaUma text flag of concept 45.
            mSALARIO_BASE = IIf(oCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The base for the exempt limit follows the Exento_UMA flag instead, so the two bases
            ' can differ.
            mSALARIO_MINIMO = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' Upper bound for a computed voucher: base times 15 days plus pending days; with a
            ' base of 100 and 2 pending days the cap is 1700.
            mMONTO_VALE_TOTAL = mSALARIO_BASE * (15 + oCONCEPTOS("DPEND").Total)
            ' Monthly exempt limit is 30 times the chosen base, less EX49 already accumulated this
            ' month, floored at zero; 100 times 30 is 3000, minus 2000 already exempted leaves
            ' 1000. Despite its name, the variable holds an amount, not days.
            mDIAS_LIMITE = mSALARIO_MINIMO * 30
            mDIAS_LIMITE = mDIAS_LIMITE - oACUMULADOS("EX49").AcumuladoMensual
            mDIAS_LIMITE = IIf(mDIAS_LIMITE <= 0, 0, mDIAS_LIMITE)

            GAM_ = 0

            ' A captured voucher takes Cap1 as is, is not held to the overall cap, and is only
            ' limited in its exempt share.
            If oCONCEPTOS("45").Capturado Then
                If oCONCEPTOS("45").Cap1 <> 0 Then
                    GAM_ = oCONCEPTOS("45").Cap1
                Else
                    GAM_ = 0
                End If
                If GAM_ > mDIAS_LIMITE Then
                    mMONTO_VALE_PARCIAL = mDIAS_LIMITE
                Else
                    mMONTO_VALE_PARCIAL = GAM_
                End If
            Else

                ' Category S workers: companies outside the listed keys use the ValesDespensaSp
                ' rate on daily salary per paid day; 009 uses fixed amounts; the other listed
                ' companies leave the voucher at zero.
                If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                    If mTRABAJADOR_.ClaveCompania.Trim <> "009" And mTRABAJADOR_.ClaveCompania.Trim <> "012" And mTRABAJADOR_.ClaveCompania.Trim <> "002" And mTRABAJADOR_.ClaveCompania.Trim <> "003" And mTRABAJADOR_.ClaveCompania.Trim <> "006" Then
                        mFACTOR_VALES_DESPENSA_ = gPARAMS02.ValesDespensaSp
                        GAM_ = mTRABAJADOR_.SueldoDiario * mSUMA_DERECHOS_ACTUAL * mFACTOR_VALES_DESPENSA_
                    Else
                        ' Fixed monthly amounts prorated per calendar day; SPB in a 31-day month
                        ' with 15 paid days gives 160 / 31 * 15, about 77.42. Other factor types
                        ' for 009 leave the voucher at zero.
                        If mTRABAJADOR_.ClaveCompania.Trim = "009" And mTRABAJADOR_.TipoFactor.Trim = "SPB" Then GAM_ = (160 / mDIAS_) * mSUMA_DERECHOS_ACTUAL
                        If mTRABAJADOR_.ClaveCompania.Trim = "009" And mTRABAJADOR_.TipoFactor.Trim = "SNB" Then GAM_ = (375 / mDIAS_) * mSUMA_DERECHOS_ACTUAL
                    End If

                Else

                    ' Workers of any other category use the ValesDespensaCp rate, except company
                    ' 009.
                    If mTRABAJADOR_.ClaveCompania.Trim <> "009" Then
                        mFACTOR_VALES_DESPENSA_ = gPARAMS02.ValesDespensaCp

                        GAM_ = mTRABAJADOR_.SueldoDiario * mSUMA_DERECHOS_ACTUAL * mFACTOR_VALES_DESPENSA_
                    Else
                        ' Company 009 gets 8 percent of daily salary per paid day; 500 a day over
                        ' 15 days gives 600.
                        If mTRABAJADOR_.ClaveCompania.Trim = "009" Then GAM_ = (mTRABAJADOR_.SueldoDiario * 0.08) * mSUMA_DERECHOS_ACTUAL
                    End If

                End If

                ' A computed voucher never exceeds the overall cap worked out above.
                If GAM_ > mMONTO_VALE_TOTAL Then
                    GAM_ = mMONTO_VALE_TOTAL
                End If

                ' The exempt share is the smaller of the voucher and the remaining monthly limit.
                If GAM_ > mDIAS_LIMITE Then
                    mMONTO_VALE_PARCIAL = mDIAS_LIMITE
                Else
                    mMONTO_VALE_PARCIAL = GAM_
                End If
            End If

            ' Concepts 49 and EX49 both record the exempt share, and EX49 builds up the
            ' month-to-date figure read back at the next limit check.
            If GAM_ > 0 Then
                oCONCEPTOS("45").Total = GAM_
                oCONCEPTOS("45").Exento = mMONTO_VALE_PARCIAL

                oCONCEPTOS("49").Total = mMONTO_VALE_PARCIAL
                oCONCEPTOS("EX49").Total = mMONTO_VALE_PARCIAL


                ' Only the taxable excess goes into PSGR; a voucher of 1200 against a limit of
                ' 1000 adds 200.
                oCONCEPTOS("PSGR").Total += oCONCEPTOS("45").Total - oCONCEPTOS("45").Exento
            End If


        Catch ex As Exception
            ' The worker key in the message identifies which employee failed; the function returns
            ' no value either way.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement (concept 45A), always fully taxable. It starts from zero, so
    ''' any company, branch or category not matched below ends with a zero total.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim oACUMULADOS As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            oCONCEPTOS("45A").Total = 0

            ' Loads kardex data on the worker object before the calculation.
            mTRABAJADOR_.LoadKardexBasico()

            Dim mSUMA_DERECHOS_ACTUAL As Double
            Dim mSUMA_DERECHOS_ACUMULADO As Double
            Dim mSUMA_DERECHOS_TOTAL As Double
            Dim mDIAS As Double = DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO_.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO_.FechaInicial))

            ' Paid days: the four day concepts, less absences, plus DIASO.
            mSUMA_DERECHOS_ACTUAL = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DPEND").Total
            mSUMA_DERECHOS_ACTUAL = mSUMA_DERECHOS_ACTUAL - oCONCEPTOS("DAUS").Total
            mSUMA_DERECHOS_ACTUAL = mSUMA_DERECHOS_ACTUAL + oCONCEPTOS("DIASO").Total

            mSUMA_DERECHOS_ACUMULADO = oACUMULADOS("DVIG").AcumuladoMensual + oACUMULADOS("DVAC").AcumuladoMensual + oACUMULADOS("SEPD").AcumuladoMensual + oACUMULADOS("DPEND").AcumuladoMensual
            mSUMA_DERECHOS_ACUMULADO = mSUMA_DERECHOS_ACUMULADO - oACUMULADOS("DAUS").AcumuladoMensual
            mSUMA_DERECHOS_ACUMULADO = mSUMA_DERECHOS_ACUMULADO + oACUMULADOS("DIASO").AcumuladoMensual
            mSUMA_DERECHOS_TOTAL = mSUMA_DERECHOS_ACTUAL + mSUMA_DERECHOS_ACUMULADO

            ' Exempt ceiling per paid day; it only limits the uncaptured company 006 category C
            ' case.
            Dim mSALARIO_MINIMO As Double = IIf(oCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mMONTO_EXENTO As Double = mSALARIO_MINIMO * mSUMA_DERECHOS_ACTUAL

            ' A captured Cap1 is a monthly amount prorated by paid days: category C divides by 30,
            ' other categories by the real days in the month. Cap1 900 with 15 days gives 450 for
            ' C and about 435.48 in a 31-day month otherwise.
            If oCONCEPTOS("45A").Capturado Then
                If mTRABAJADOR_.ClaveCompania.Trim = "001" Or mTRABAJADOR_.ClaveCompania.Trim = "004" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        oCONCEPTOS("45A").Total = (oCONCEPTOS("45A").Cap1 / 30) * mSUMA_DERECHOS_ACTUAL
                    Else
                        oCONCEPTOS("45A").Total = (oCONCEPTOS("45A").Cap1 / mDIAS) * mSUMA_DERECHOS_ACTUAL
                    End If
                End If
                'hidalgo
                If mTRABAJADOR_.ClaveCompania.Trim = "005" And mTRABAJADOR_.ClaveSucursal.Trim = "005" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        oCONCEPTOS("45A").Total = (oCONCEPTOS("45A").Cap1 / 30) * mSUMA_DERECHOS_ACTUAL
                    Else
                        oCONCEPTOS("45A").Total = (oCONCEPTOS("45A").Cap1 / mDIAS) * mSUMA_DERECHOS_ACTUAL
                    End If
                End If
                'nuevo leon
                If mTRABAJADOR_.ClaveCompania.Trim = "005" And mTRABAJADOR_.ClaveSucursal.Trim = "012" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        oCONCEPTOS("45A").Total = (oCONCEPTOS("45A").Cap1 / 30) * mSUMA_DERECHOS_ACTUAL
                    Else
                        oCONCEPTOS("45A").Total = (oCONCEPTOS("45A").Cap1 / mDIAS) * mSUMA_DERECHOS_ACTUAL
                    End If
                End If

                If mTRABAJADOR_.ClaveCompania.Trim = "002" Or mTRABAJADOR_.ClaveCompania.Trim = "003" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        oCONCEPTOS("45A").Total = (oCONCEPTOS("45A").Cap1 / 30) * mSUMA_DERECHOS_ACTUAL
                    Else
                        oCONCEPTOS("45A").Total = (oCONCEPTOS("45A").Cap1 / mDIAS) * mSUMA_DERECHOS_ACTUAL
                    End If
                End If

                ' For company 006 only category S prorates the captured amount; category C keeps
                ' zero here.
                If mTRABAJADOR_.ClaveCompania.Trim = "006" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                        oCONCEPTOS("45A").Total = (oCONCEPTOS("45A").Cap1 / mDIAS) * mSUMA_DERECHOS_ACTUAL
                    End If
                End If
            Else
                ' Without capture only company 006 category C gets a value: 10 percent of daily
                ' salary per paid day, capped at the ceiling times paid days. 500 a day over 15
                ' days gives 750, under a 250 ceiling of 3750.
                If mTRABAJADOR_.ClaveCompania.Trim = "006" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then

                        mSALARIO_MINIMO = IIf(oCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        mMONTO_EXENTO = mSALARIO_MINIMO * mSUMA_DERECHOS_ACTUAL

                        oCONCEPTOS("45A").Total = mTRABAJADOR_.SueldoDiario * 0.1 * mSUMA_DERECHOS_ACTUAL
                        If oCONCEPTOS("45A").Total > mMONTO_EXENTO Then oCONCEPTOS("45A").Total = mMONTO_EXENTO
                    End If
                End If
            End If

            ' The complement has no exempt share, so the whole total is taxable.
            oCONCEPTOS("45A").Exento = 0
            oCONCEPTOS("45A").Gravado = oCONCEPTOS("45A").Total - oCONCEPTOS("45A").Exento


        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sickness subsidy (concept 46). A Subsidio_Incap setting of 0 skips it entirely; 1 makes the
    ''' total taxable and 2 makes it exempt; any other value leaves Exento and Gravado untouched.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            If gPARAMS02.Subsidio_Incap = 0 Then Exit Function
            ' The first non-zero capture wins: Cap1 days paid at 40 percent of daily salary (3
            ' days at 1000 gives 1200), Cap2 days at full daily salary, Cap3 a fixed amount. With
            ' no captures the existing Total is kept.
            If oCONCEPTOS("46").Cap1 <> 0 Then
                oCONCEPTOS("46").Total = mTRABAJADOR_.SueldoDiario * 0.4 * oCONCEPTOS("46").Cap1
            ElseIf oCONCEPTOS("46").Cap2 <> 0 Then
                oCONCEPTOS("46").Total = mTRABAJADOR_.SueldoDiario * oCONCEPTOS("46").Cap2
            ElseIf oCONCEPTOS("46").Cap3 <> 0 Then
                oCONCEPTOS("46").Total = oCONCEPTOS("46").Cap3
            End If

            If gPARAMS02.Subsidio_Incap = 1 Then
                oCONCEPTOS("46").Exento = 0
                oCONCEPTOS("46").Gravado = oCONCEPTOS("46").Total
            End If

            If gPARAMS02.Subsidio_Incap = 2 Then
                oCONCEPTOS("46").Exento = oCONCEPTOS("46").Total
                oCONCEPTOS("46").Gravado = 0
            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net salary adjustment (concept 50), taken from the first non-zero of Cap1, Cap2 and Cap3,
    ''' fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("50").Cap1 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap1
            ElseIf oCONCEPTOS("50").Cap2 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap2
            ElseIf oCONCEPTOS("50").Cap3 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap3
            End If

            ' Adding to PGR1 puts the adjustment in the taxable base read by d_51_ISPT_; with no
            ' captures whatever Total the concept already held is added.
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("50").Total

            oCONCEPTOS("50").Exento = 0
            oCONCEPTOS("50").Gravado = oCONCEPTOS("50").Total - oCONCEPTOS("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT refund (concept 56B), taken from the first non-zero capture like concept 50.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("56B").Cap1 <> 0 Then
                oCONCEPTOS("56B").Total = oCONCEPTOS("56B").Cap1
            ElseIf oCONCEPTOS("56B").Cap2 <> 0 Then
                oCONCEPTOS("56B").Total = oCONCEPTOS("56B").Cap2
            ElseIf oCONCEPTOS("56B").Cap3 <> 0 Then
                oCONCEPTOS("56B").Total = oCONCEPTOS("56B").Cap3
            End If

            ' The refund joins PGR1 and so raises the taxable base of d_51_ISPT_.
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("56B").Total

            oCONCEPTOS("56B").Exento = 0
            oCONCEPTOS("56B").Gravado = oCONCEPTOS("56B").Total - oCONCEPTOS("56B").Exento


        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Perception adjustment 890Z: a captured Cap1 becomes the total; otherwise the total is left
    ''' unchanged.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("890Z").Capturado Then
                oCONCEPTOS("890Z").Total = oCONCEPTOS("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Deduction adjustment 590Z, the same capture rule as 890Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("590Z").Capturado Then
                oCONCEPTOS("590Z").Total = oCONCEPTOS("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Withholding (concept 51B) on PTU and on concepts 31 and 31A when they are marked with
    ''' Reglamento 86. Each amount is turned into a monthly share, the tax on base salary plus that
    ''' share is compared with the tax on base salary alone, and the extra tax per unit of share is
    ''' applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_DE_PAGO As Integer
        Dim SUELDO_BASE_ As Double
        Dim ISR_BASE1_ As Double
        Dim PTU_ As Double
        Dim SUELDO_TOTAL_ As Double
        Dim ISR_BASE2_ As Double
        Dim DIFERENCIA_ISR_ As Double
        Dim ISR_X_DIA_ As Double

        Dim B_IMPUESTOS As New CLS_IMPUESTOS
        Dim C_IMPUESTOS As New CLS_IMPUESTOS
        Dim D_IMPUESTOS As New CLS_IMPUESTOS
        Dim IMSS_ As Double
        Dim ISR_IMSS_ As Double
        Dim ISR_FINAL_ As Double

        Dim mISR_DIARIO_INDIVIDUAL As Double
        Dim mISR_DIARIO_PROMEDIO As Double
        Dim ACUMULADO_ISR_FINAL As Double
        Try
            oCONCEPTOS = mCONCEPTOS

            DIAS_DE_PAGO = DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO.FechaInicial))
            ' Monthly base salary uses a flat 30 days regardless of the month.
            SUELDO_BASE_ = mTRABAJADOR.SueldoDiario * 30
            ACUMULADO_ISR_FINAL = 0
            ISR_IMSS_ = 0

            ' B_IMPUESTOS keeps the tax on base salary alone, the reference that every difference
            ' below subtracts.
            B_IMPUESTOS.CalculoReglamento113SinSubsEmp_(SUELDO_BASE_)

            ' A captured 51B replaces the whole calculation.
            If oCONCEPTOS("51B").Capturado Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
            Else

                If oCONCEPTOS("08A").Reglamento = 86 Then
                    PTU_ = oCONCEPTOS("08A").Total
                    ' Monthly share of the annual amount: divided by 365 and times 30.4. PTU of
                    ' 3650 gives 304; if the tax rises by 30.4 the rate is 0.1 and the withholding
                    ' 365.
                    SUELDO_TOTAL_ = (PTU_ / 365) * 30.4
                    ISR_BASE2_ = SUELDO_BASE_ + SUELDO_TOTAL_
                    C_IMPUESTOS.CalculoReglamento113SinSubsEmp_(ISR_BASE2_)
                    DIFERENCIA_ISR_ = C_IMPUESTOS.ISPT - B_IMPUESTOS.ISPT
                    ' The rate is only taken when the share is non-zero, which avoids dividing by
                    ' zero when the amount is zero.
                    If SUELDO_TOTAL_ <> 0 Then
                        ISR_X_DIA_ = DIFERENCIA_ISR_ / SUELDO_TOTAL_
                        ISR_IMSS_ = (PTU_ * ISR_X_DIA_)
                    Else
                        ISR_IMSS_ = 0
                    End If
                Else
                    ISR_IMSS_ = 0
                End If

                If oCONCEPTOS("31").Reglamento = 86 Then
                    'TRATA DE CALCULAR LA DIFERENCIA ENTRE LOS DOS REGLAMENTOS CON EL PTU PARA QUE SEA PROPORCIONAL AL RESTO DE LOS PAGOS
                    'ASI PUEDA PAGARLA POR SEPARADO EN UNA NOMINA QUE NO SEA DEL IMSS PARA QUE NO AFECTE EL RESTO DE LOS PAGOS(ISR)
                    IMSS_ = oCONCEPTOS("31").Total - oCONCEPTOS("EX31").Total
                    ' For 31 only the taxable part (total less EX31) counts, and 16A is added to
                    ' the base of the comparison.
                    SUELDO_TOTAL_ = (IMSS_ / 365) * 30.4
                    ISR_BASE2_ = SUELDO_BASE_ + SUELDO_TOTAL_ + oCONCEPTOS("16A").Total
                    ' C_IMPUESTOS is reused; each call recomputes ISPT for the new base before the
                    ' difference is read.
                    C_IMPUESTOS.CalculoReglamento113SinSubsEmp_(ISR_BASE2_)
                    DIFERENCIA_ISR_ = C_IMPUESTOS.ISPT - B_IMPUESTOS.ISPT
                    If SUELDO_TOTAL_ <> 0 Then
                        ISR_X_DIA_ = DIFERENCIA_ISR_ / SUELDO_TOTAL_
                        ACUMULADO_ISR_FINAL += (IMSS_ * ISR_X_DIA_)
                    Else
                        ACUMULADO_ISR_FINAL += 0
                    End If
                Else
                    ACUMULADO_ISR_FINAL += 0
                End If

                If oCONCEPTOS("31A").Reglamento = 86 Then
                    'TRATA DE CALCULAR LA DIFERENCIA ENTRE LOS DOS REGLAMENTOS CON EL P.T.U PARA QUE SEA PROPORCIONAL AL RESTO DE LOS PAGOS
                    'ASI YA QUE PUEDE PAGAR LA P.T.U POR SEPARADO EN UNA NOMINA QUE NO SEA DEL IMSS PARA QUE NO AFECTE EL RESTO DE LOS PAGOS(ISR)
                    IMSS_ = oCONCEPTOS("31A").Total
                    ' For 31A the whole total counts and 16A is not added.
                    SUELDO_TOTAL_ = (IMSS_ / 365) * 30.4
                    ISR_BASE2_ = SUELDO_BASE_ + SUELDO_TOTAL_
                    C_IMPUESTOS.CalculoReglamento113SinSubsEmp_(ISR_BASE2_)
                    DIFERENCIA_ISR_ = C_IMPUESTOS.ISPT - B_IMPUESTOS.ISPT
                    If SUELDO_TOTAL_ <> 0 Then
                        ISR_X_DIA_ = DIFERENCIA_ISR_ / SUELDO_TOTAL_
                        ACUMULADO_ISR_FINAL += (IMSS_ * ISR_X_DIA_)
                    Else
                        ACUMULADO_ISR_FINAL += 0
                    End If
                Else
                    ACUMULADO_ISR_FINAL += 0
                End If

                ' Both PTU and concept withholdings are summed, and a negative result is raised to
                ' zero.
                oCONCEPTOS("51B").Total = ACUMULADO_ISR_FINAL + ISR_IMSS_

                If oCONCEPTOS("51B").Total < 0 Then oCONCEPTOS("51B").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Table-based ISR: the whole work happens in MOD_FUNCIONES.CalculaISRNominaSegunTabla; being
    ''' Overridable, a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Call MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' ISR on the taxable base PGR1 plus PSGR with the monthly tables. Mid-month the base is
    ''' projected to a DiasProyecta period and the tax scaled back to paid days; at month end the
    ''' real monthly base is taxed and what was already withheld or credited this month is
    ''' subtracted. The net lands in 51 when positive or 51A when negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim oACUMULADOS As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Tabla As System.Data.DataTable
            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double

            Dim mMONTO_GRAVADO As Double
            Dim mMONTO_GRAVADO_ANUALIZADO As Double
            Dim mMONTO_A_RETENER As Double

            Dim DiasProyecta As Double
            DiasProyecta = gPARAMS02.DiasProyecta

            Dim mSUMA_DERECHOS_ACTUAL As Double
            Dim mSUMA_DERECHOS_ACUMULADO As Double
            Dim mSUMA_DERECHOS_TOTAL As Double

            ' Unlike the voucher methods, these day sums add DIASC and do not include DIASO.
            mSUMA_DERECHOS_ACTUAL = oCONCEPTOS("DVIG").Total + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total
            mSUMA_DERECHOS_ACTUAL -= oCONCEPTOS("DAUS").Total
            mSUMA_DERECHOS_ACUMULADO = oACUMULADOS("DVIG").AcumuladoMensual + oACUMULADOS("SEPD").AcumuladoMensual + oACUMULADOS("DPEND").AcumuladoMensual + oACUMULADOS("DVAC").AcumuladoMensual + oACUMULADOS("DIASC").AcumuladoMensual
            mSUMA_DERECHOS_ACUMULADO -= oACUMULADOS("DAUS").AcumuladoMensual
            mSUMA_DERECHOS_TOTAL = mSUMA_DERECHOS_ACTUAL + mSUMA_DERECHOS_ACUMULADO


            ' With no taxable perceptions, IMP1, SUBS and CRED are all set to zero.
            If oCONCEPTOS("PGR1").Total + oCONCEPTOS("PSGR").Total > 0 Then
                If mPERIODO_.IsMesFin Then
                    ' At month end the taxable amount is month-to-date plus current PGR1 and PSGR,
                    ' not projected; zero when there are no paid days now.
                    mMONTO_GRAVADO = IIf(mSUMA_DERECHOS_ACTUAL > 0, (oACUMULADOS("PGR1").AcumuladoMensual + oCONCEPTOS("PGR1").Total + oACUMULADOS("PSGR").AcumuladoMensual + oCONCEPTOS("PSGR").Total), 0)
                Else
                    ' Projection: taxable amount per paid day this month times DiasProyecta; 5000
                    ' over 15 days with 30.4 gives about 10133.33.
                    mMONTO_GRAVADO = IIf(mSUMA_DERECHOS_ACTUAL > 0, ((oACUMULADOS("PGR1").AcumuladoMensual + oCONCEPTOS("PGR1").Total + oACUMULADOS("PSGR").AcumuladoMensual + oCONCEPTOS("PSGR").Total) / mSUMA_DERECHOS_TOTAL * DiasProyecta), 0)
                End If

                ' A captured PGR1 replaces both the concept and the taxable amount, bypassing the
                ' projection.
                If oCONCEPTOS("PGR1").Cap1 <> 0 Then
                    oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
                    mMONTO_GRAVADO = oCONCEPTOS("PGR1").Total
                ElseIf oCONCEPTOS("PGR1").Cap2 <> 0 Then
                    oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap2
                    mMONTO_GRAVADO = oCONCEPTOS("PGR1").Total
                ElseIf oCONCEPTOS("PGR1").Cap3 <> 0 Then
                    oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap3
                    mMONTO_GRAVADO = oCONCEPTOS("PGR1").Total
                End If

                ' Tax table rows are looked up by the taxable amount; 113 gives the tax and 115
                ' the credit.
                Dim mTABLA As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mMONTO_GRAVADO)
                Dim mTABLA2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mMONTO_GRAVADO)
                Dim mTABLA3 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mMONTO_GRAVADO)

                LimiteInferior = mTABLA.LimiteInferior
                CuotaFija = mTABLA.CuotaFija
                Excedente = mTABLA.Excedente / 100

                ' Tax is the excess over the lower limit times the rate percent, plus the fixed
                ' fee; 10000 over 8000 at 20 percent plus 900 gives 1300.
                mMONTO_A_RETENER = ((mMONTO_GRAVADO - LimiteInferior) * Excedente) + CuotaFija
                If mPERIODO_.IsMesFin Then
                    mMONTO_A_RETENER = mMONTO_A_RETENER - oACUMULADOS("IMP1").AcumuladoMensual
                Else
                    ' Projected tax scaled back to paid days: 1300 / 30.4 * 15 is about 641.45.
                    mMONTO_A_RETENER = (mMONTO_A_RETENER / DiasProyecta) * mSUMA_DERECHOS_ACTUAL
                End If

                oCONCEPTOS("IMP1").Total = mMONTO_A_RETENER
                ' A captured IMP1 overrides the computed tax.
                If oCONCEPTOS("IMP1").Capturado Then oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1

                oCONCEPTOS("SUBS").Total = 0

                ' The credit is the fixed fee of table 115 for the same taxable amount.
                Dim mCREDITO_ As Double = mTABLA3.CuotaFija

                If mPERIODO_.IsMesFin Then
                    mCREDITO_ = mCREDITO_ - oACUMULADOS("CRED").AcumuladoMensual
                    ' At month end the credit already granted this month is removed before
                    ' prorating by period days and paid days.
                    mCREDITO_ = (mCREDITO_ / mPERIODO_.Dias) * mSUMA_DERECHOS_ACTUAL
                Else
                    mCREDITO_ = (mCREDITO_ / DiasProyecta) * mSUMA_DERECHOS_ACTUAL
                End If
                oCONCEPTOS("CRED").Total = mCREDITO_

                If oCONCEPTOS("CRED").Capturado Then oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1

            Else
                oCONCEPTOS("IMP1").Total = 0
                oCONCEPTOS("SUBS").Total = 0
                oCONCEPTOS("CRED").Total = 0
            End If

            ' A positive net goes to 51, a negative one to 51A as a negative value; exactly zero
            ' leaves both as they were.
            Dim ISR_ As Double = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total
            If ISR_ > 0 Then
                oCONCEPTOS("51").Total = ISR_
                oCONCEPTOS("51A").Total = 0
            ElseIf ISR_ < 0 Then
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = ISR_
            End If

            ' Month-end review when there are perceptions; days here subtract incapacity days as
            ' an absolute value whatever their sign.
            If mPERIODO_.IsMesFin And oCONCEPTOS("PERC").Total > 0 Then

                Dim DiasMes As Integer
                DiasMes = DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO_.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO_.FechaInicial))
                Dim suma As Double = 0
                suma += oCONCEPTOS("DVIG").Total + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total
                suma -= oCONCEPTOS("DAUS").Total + IIf(oCONCEPTOS("DINCAP").Total < 0, oCONCEPTOS("DINCAP").Total * -1, oCONCEPTOS("DINCAP").Total)
                suma += oACUMULADOS("DVIG").AcumuladoMensual + oACUMULADOS("SEPD").AcumuladoMensual + oACUMULADOS("DPEND").AcumuladoMensual + oACUMULADOS("DVAC").AcumuladoMensual
                suma -= oACUMULADOS("DAUS").AcumuladoMensual + IIf(oACUMULADOS("DINCAP").AcumuladoMensual < 0, oACUMULADOS("DINCAP").AcumuladoMensual * -1, oACUMULADOS("DINCAP").AcumuladoMensual)
                ' Workers with Aplica_Dev_ISR and negative tax get the refund in 800 as a positive
                ' amount, and 51A holds the credit for the month's paid days as a negative value.
                If mTRABAJADOR_.Aplica_Dev_ISR And oCONCEPTOS("IMP1").Total < 0 Then
                    oCONCEPTOS("800").Total = oCONCEPTOS("IMP1").Total * -1
                    oCONCEPTOS("51").Total = 0
                    oCONCEPTOS("51A").Total = (oCONCEPTOS("CRED").Total / DiasMes) * suma * -1
                    If oCONCEPTOS("PERC").Total <= 0 Then
                        oCONCEPTOS("IMP1").Total = 0
                        oCONCEPTOS("CRED").Total = 0
                        oCONCEPTOS("800").Total = 0
                    End If
                ElseIf Not mTRABAJADOR_.Aplica_Dev_ISR And oCONCEPTOS("IMP1").Total < 0 Then
                    oCONCEPTOS("IMP1").Total = 0
                    oCONCEPTOS("CRED").Total = 0
                    oCONCEPTOS("51").Total = 0
                    oCONCEPTOS("51A").Total = 0
                End If
            End If

            ' Captures come last so they override everything above; 51A is checked after 51, so if
            ' both are captured 51A wins and 51 ends at zero.
            If oCONCEPTOS("51").Capturado Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
                oCONCEPTOS("51A").Total = 0
            End If

            If oCONCEPTOS("51A").Capturado Then
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
