' Computes payroll deduction concepts for one worker and one period by writing Total, and for some
' concepts Saldo, on items of a concept collection keyed by string codes. Each routine checks
' whether the concept was captured by hand and then takes its Cap1, Cap2 or Cap3 value. Otherwise
' it derives the amount from other concepts' totals, worker fields, gPARAMS02 parameters, the
' dbPORCIMSS rate table or the saldos collection. Several routines read totals that other routines
' produce, such as PERC, 42, 45, 01, 51, 52 and the DVIG/DVAC/DPEND day counts, so the calling
' order decides which values they see. Every routine catches any exception, shows it in a
' MessageBox prefixed with the routine's name and returns normally, so a failure leaves the
' affected totals as they were.
Imports System.Windows.Forms

Partial Public Class CLS_REEF
    Implements I_FORMULARIO
#Region "DEDUCCIONES"
    ''' <summary>
    ''' Installment deduction for code 51C, drawn from outstanding balances. Totals are added onto
    ''' whatever the 51C item already holds, not reset, so calling this twice in one run counts each
    ''' balance twice.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mTotal As Double
            Dim mDescuento As CLS_SALDOS
            ' When captured, Total ends up as Cap1 on both branches; the else branch only makes
            ' the zero case explicit.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' With no saldos collection and nothing captured, the 51C item is left untouched.
                If Not mSALDOS Is Nothing Then
                    For Each mDescuento In mSALDOS
                        If mDescuento.ClaveConcepto = "51C" Then
                            ' Remainder after this period's installment. For example, Saldo 1000
                            ' and Descuento 300 give 700: Total gains 300 and Saldo gains 700.
                            ' Saldo 200 and Descuento 300 give -100: Total gains only the 200
                            ' still owed.
                            mTotal = mDescuento.Saldo - mDescuento.Descuento
                            With mCONCEPTOS.Item("51C")
                                ' The IIf caps the amount charged at the outstanding balance, so
                                ' the deduction never exceeds what is left on the row.
                                .Total = .Total + IIf(mTotal > 0, mDescuento.Descuento, mDescuento.Saldo)
                                ' Added on every matching row, so with several 51C rows this
                                ' holds the sum of their remainders. A remainder of exactly zero
                                ' also lands on the Saldo branch above and adds 0.
                                mCONCEPTOS.Item("51C").Saldo = mCONCEPTOS.Item("51C").Saldo + IIf(mTotal > 0, mTotal, 0)
                            End With
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' The error is shown and swallowed; callers get no signal that 51C was not computed.
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Employee social-security dues (code 52). The amount is built from five components that use
    ''' rates from the newest dbPORCIMSS row in effect at the period start, the worker's integrated
    ''' salary, the daily UMA and the period's day counts.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mUMA As Double = gPARAMS02.UMA_Diario
                Dim mUMA_Diario As Double = gPARAMS02.UMA_Diario

                Dim mIncapacidadEnfGral As Double
                Dim mPrimaVacDiaria As Double
                Dim mPercVariablesDiario As Double

                Dim mDIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mDIAS_VIGENTES As Integer = .Item("DVIG").Total + .Item("DPXP").Total
                Dim mDIAS_COTIZADOS As Integer
                Dim mDIAS_INCAP As Integer
                Dim mDIAS_AUS As Integer
                Dim mSUELDO_COTIZA As Double

                Dim dvIMSS As Double
                Dim mRCV As Double
                Dim mINFONAVIT_APORT As Double

                Dim mImporteCreditoInfonavit As Double

                Dim _cpt As Double
                Dim _pdt As Double
                Dim _crpt As Double
                Dim _ivt As Double
                Dim _cvt As Double
                Dim _cvst As Integer
                Dim _ivst As Integer


                Dim vIMSS As DataRow()
                Dim vIMSS_ As DataRow
                With .Item("52")
                    ' Captured values take precedence in the order Cap1, Cap2, Cap3. Only Cap1
                    ' also overwrites the DVIG day count, so routines that read DVIG later in the
                    ' run, such as d_56, d_59 and d_60, see the captured figure.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                            mCONCEPTOS.Item("DVIG").Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        With mTRABAJADOR
                            ' Workers earning at or below the minimum wage owe nothing here, and
                            ' 52A is not cleared on this path.
                            If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                mCONCEPTOS.Item("52").Total = 0
                            Else
                                mPrimaVacDiaria = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                                mPercVariablesDiario = (mCONCEPTOS.Item("10").Total _
                                                        + mCONCEPTOS.Item("19").Total _
                                                        + mCONCEPTOS.Item("18").Total _
                                                        + mCONCEPTOS.Item("17").Total _
                                                        + mCONCEPTOS.Item("45").Total) / .DiasTrabajados
                                mSUELDO_COTIZA = .SueldoIntegrado

                                ' Takes the newest rate row effective as of the period's start
                                ' date. If no row qualifies, every rate stays 0 and the dues
                                ' come out 0.
                                vIMSS = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                                ' The filter date is written as invariant MM/dd/yyyy because
                                ' DataTable filter expressions read #...# date literals in that
                                ' form whatever the machine's culture.
                                If vIMSS.Length > 0 Then
                                    vIMSS_ = vIMSS(0)
                                    ' Null columns become 0, so a missing rate silently removes
                                    ' its component from the total.
                                    _cpt = IIf(Not IsDBNull(vIMSS_("cpt")), vIMSS_("cpt"), 0)
                                    _pdt = IIf(Not IsDBNull(vIMSS_("pdt")), vIMSS_("pdt"), 0)
                                    _crpt = IIf(Not IsDBNull(vIMSS_("crpt")), vIMSS_("crpt"), 0)
                                    _ivt = IIf(Not IsDBNull(vIMSS_("ivt")), vIMSS_("ivt"), 0)
                                    _cvt = IIf(Not IsDBNull(vIMSS_("cvt")), vIMSS_("cvt"), 0)
                                    ' The two multiplier columns go into Integer variables, so a
                                    ' fractional value in the table is rounded to a whole number
                                    ' by the implicit conversion.
                                    _cvst = IIf(Not IsDBNull(vIMSS_("cvst")), vIMSS_("cvst"), 0)
                                    _ivst = IIf(Not IsDBNull(vIMSS_("ivst")), vIMSS_("ivst"), 0)
                                End If

                                ' Contributed days are valid days plus pending, vacation and DPXP
                                ' days.
                                mDIAS_COTIZADOS = mCONCEPTOS.Item("DVIG").Total _
                                                    + mCONCEPTOS.Item("DPEND").Total _
                                                    + mCONCEPTOS.Item("DVAC").Total _
                                                    + mCONCEPTOS.Item("DPXP").Total

                                ' Absence days count toward the first three components but not
                                ' toward the two capped components below.
                                mDIAS_AUS = mCONCEPTOS.Item("DAUS").Total
                                mDIAS_INCAP = mCONCEPTOS.Item("DINCAP").Total


                                ' Only salary above three UMA is charged. For example, integrated
                                ' salary 500, UMA 100, cpt 1.1 and 15 days give (500 - 300) *
                                ' 0.011 * 15 = 33. A salary under 300 makes the result negative,
                                ' and the next step clamps it to 0.
                                dvIMSS = (mSUELDO_COTIZA - (mUMA * 3)) * (_cpt / 100) * (mDIAS_COTIZADOS + mDIAS_AUS)

                                If dvIMSS < 0 Then dvIMSS = 0

                                ' This component and the next are charged on the full integrated
                                ' salary with no threshold.
                                mIncapacidadEnfGral = (mSUELDO_COTIZA * (_pdt / 100)) * (mDIAS_COTIZADOS + mDIAS_AUS)
                                mRCV = (mSUELDO_COTIZA * (_crpt / 100)) * (mDIAS_COTIZADOS + mDIAS_AUS)

                                ' The salary base is capped at _ivst times UMA. For example, with
                                ' _ivst 25 and UMA 100 the cap is 2500, so a salary of 3000 is
                                ' charged as 2500 while a salary of 2000 is charged as 2000.
                                If .SueldoIntegrado >= (_ivst * mUMA) Then
                                    mINFONAVIT_APORT = mUMA * _ivst * (_ivt / 100) * mDIAS_COTIZADOS
                                Else
                                    mINFONAVIT_APORT = .SueldoIntegrado * (_ivt / 100) * mDIAS_COTIZADOS
                                End If

                                ' Same cap rule as above, using the _cvst multiplier and the _cvt
                                ' rate.
                                If .SueldoIntegrado >= (_cvst * mUMA) Then
                                    mImporteCreditoInfonavit = mUMA * _cvst * (_cvt / 100) * mDIAS_COTIZADOS
                                Else
                                    mImporteCreditoInfonavit = .SueldoIntegrado * (_cvt / 100) * mDIAS_COTIZADOS
                                End If

                                If dvIMSS < 0 Then dvIMSS = 0

                                ' The sum replaces any earlier 52 total, and 52A is zeroed only on
                                ' this computed path.
                                mCONCEPTOS.Item("52").Total = dvIMSS + mIncapacidadEnfGral + mRCV + mINFONAVIT_APORT + mImporteCreditoInfonavit
                                mCONCEPTOS.Item("52A").Total = 0
                            End If
                        End With
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Food-voucher deduction (code 53), tied to the voucher concepts 45 and 45A.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If mCONCEPTOS.Item("53").Capturado Then
                    ' A captured non-zero Cap1 also overwrites concept 45, so the earning and the
                    ' deduction match. A captured zero changes neither item.
                    If mCONCEPTOS.Item("53").Cap1 <> 0 Then
                        mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("53").Cap1
                        mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("53").Cap1

                    End If
                Else
                    ' Otherwise the deduction mirrors the 45 and 45A totals already computed in
                    ' this run.
                    mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("45").Total + mCONCEPTOS.Item("45A").Total
                End If

            Catch ex As Exception
                MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Code 53B: a captured Cap1 is used even when it is zero; otherwise month-end periods get 1,
    ''' and other periods leave the total unchanged.
    ''' </summary>
    Public Function d_53B_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If mCONCEPTOS.Item("53B").Capturado Then
                    mCONCEPTOS.Item("53B").Total = mCONCEPTOS.Item("53B").Cap1
                Else
                    If mPERIODO.IsMesFin Then
                        mCONCEPTOS.Item("53B").Total = 1
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("d_53B_VALES_DESPENSA_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Savings-fund deduction (code 54) and its companion 54A, both taken from concept 42, with
    ''' running balances kept in Saldo.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        With mCONCEPTOS
            Try
                mCON = mCONCEPTOS
                If mCON.Item("54").Capturado Then
                    ' A captured non-zero Cap1 sets both 54 and 54A but leaves their Saldo values
                    ' as they were.
                    If mCON.Item("54").Cap1 <> 0 Then
                        mCON.Item("54").Total = mCON.Item("54").Cap1
                        mCON.Item("54A").Total = mCON.Item("54").Cap1

                    End If
                Else


                    ' Both items copy concept 42, so 42 must already be computed in this run.
                    mCON.Item("54").Total = mCON.Item("42").Total
                    mCON.Item("54A").Total = mCON.Item("42").Total

                    ' Only the annual 54 item is checked for Nothing, yet this branch also reads
                    ' 54A and 54B from the annual collection.
                    If mANUALES.Item("54") IsNot Nothing Then
                        ' Division binds before subtraction, so only 54B's annual amount is
                        ' halved. For example, annual 5000 plus this period's 400 minus 1000/2
                        ' gives 4900.
                        mCON.Item("54").Saldo = mANUALES.Item("54").AcumuladoAnual + mCON.Item("54").Total - mANUALES.Item("54B").AcumuladoAnual / 2
                        mCON.Item("54A").Saldo = mANUALES.Item("54A").AcumuladoAnual + mCON.Item("54A").Total - mANUALES.Item("54B").AcumuladoAnual / 2
                    Else
                        ' With no annual history, the balance starts at this period's amount.
                        mCON.Item("54").Saldo = mCON.Item("54").Total
                        mCON.Item("54A").Saldo = mCON.Item("54A").Total
                    End If

                End If
            Catch ex As Exception
                MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Alimony deduction (code 55), computed from deductions already taken in this run.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' On every non-captured run the worker's basic kardex is loaded before
                            ' the calculation call.
                            mTRABAJADOR.LoadKardexBasico()

                            ' Inside the With mPERIODO block, .TipoNomina and .Clave come from the
                            ' period. The perceptions total PERC and the 51, 51A, 52 and 51B
                            ' totals must already be computed for the pension base to be right;
                            ' the four literal zeros are fixed in this call.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(
                                mTRABAJADOR.ClaveCompania,
                                mTRABAJADOR.Clave,
                                .TipoNomina,
                                .Clave,
                                mCONCEPTOS.Item("PERC").Total,
                                mCONCEPTOS.Item("51").Total,
                                mCONCEPTOS.Item("51A").Total,
                                mCONCEPTOS.Item("52").Total,
                                0,
                                0,
                                0,
                                0,
                                mCONCEPTOS.Item("51B").Total)
                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Housing-credit repayment (code 56). The amount depends on the worker's credit type and
    ''' ValorCredito, and an insurance premium is added at bimester end.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS
            Try

                Dim _F As CLS_PERIODO
                Dim _CM As CLS_COLLECTION_CONCEPTOS
                Dim _M As CLS_TRABAJADORc

                _F = mPERIODO
                ' _CM is set to the annual collection and then immediately to the current
                ' concepts, so DT below uses this period's vacation days.
                _CM = mANUALES
                _M = mTRABAJADOR
                _CM = mCONCEPTOS
                Dim mDiasMes As Double = Date.DaysInMonth(_F.FechaInicial.Year, _F.FechaInicial.Month)
                ' DT is days worked minus vacation days.
                Dim DT As Double = _M.DiasTrabajados - _CM.Item("DVAC").Total
                Dim mDiasBimestre As Integer = DiasBimestre_(_F.FechaInicial)
                Dim mD_COTIZADOS As Double

                With mCONCEPTOS.Item("56")

                    ' Captured values take precedence in the order Cap1, Cap2, Cap3.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        mD_COTIZADOS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total

                        ' Types 1 and 4 charge ValorCredito percent of integrated salary over
                        ' valid plus vacation days. For example, 25 percent of 400 over 15 days
                        ' gives 1500.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then ''''% sobre sueldo

                            .Total = (mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * mD_COTIZADOS)) / 100

                            Dim mBaseContr As Double = mTRABAJADOR.SueldoIntegrado * mDiasMes * (mTRABAJADOR.ValorCredito / 100)


                        ElseIf mTRABAJADOR.TipoCredito = 2 Then ''''cuota fija mensual


                            ' Fixed monthly amount. Credits started on or after the cutoff date in
                            ' the code are spread over the bimester: 1000 * 2 / 61 days * 15 days
                            ' is about 491.80. Older credits are prorated over the month.
                            If mTRABAJADOR.FechaIniciaCredito.Date >= CDate("01/01/2015") Then
                                .Total = (((mTRABAJADOR.ValorCredito * 2) / mDiasBimestre) * mD_COTIZADOS)
                            Else
                                ' For example, 1000 / (30 / 15) = 500. With zero days, the inner
                                ' floating-point division gives infinity, and the total comes out
                                ' 0.
                                .Total = mTRABAJADOR.ValorCredito / (mDiasMes / mD_COTIZADOS)

                                Dim mBaseContr As Double = mTRABAJADOR.ValorCredito

                            End If

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            Dim mUMA As Double = gPARAMS02.UMA_Diario
                            Dim mDiasBimestre_ = DiasBimestre_(_F.FechaInicial)
                            ' Type 3 charges ValorCredito times UMA per bimester. The day count DT
                            ' + DPEND + DVAC equals days worked plus pending days, because DT
                            ' already removed vacation days. For example, 100 * 30 * 2 / 61 * 15
                            ' is about 1475.41. Any other credit type leaves the total unchanged.
                            mCONCEPTOS.Item("56").Total = mUMA * mTRABAJADOR.ValorCredito * 2D / mDiasBimestre_ * (DT + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total)
                        End If

                    End If
                    ' This sits outside the captured check, so a captured amount also gets the
                    ' premium. A repeated call in the same run adds it again.
                    If mPERIODO.IsBimestreFin Then ''''si el periodo es fin de bimestre agregar poliza seguro Infonavit
                        If .Total > 0 Then
                            .Total += gPARAMS02.PolizaSeguroInfonavit
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Code 56A takes the first non-zero of Cap1, Cap2 and Cap3 without consulting Capturado; if
    ''' all three are zero, the total keeps its previous value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If Not mCONCEPTOS.Item("56A").Cap1 = 0 Then
                    mCONCEPTOS.Item("56A").Total = mCONCEPTOS.Item("56A").Cap1
                ElseIf Not mCONCEPTOS.Item("56A").Cap2 = 0 Then
                    mCONCEPTOS.Item("56A").Total = mCONCEPTOS.Item("56A").Cap2
                ElseIf Not mCONCEPTOS.Item("56A").Cap3 = 0 Then
                    mCONCEPTOS.Item("56A").Total = mCONCEPTOS.Item("56A").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' For code 57, a captured item always takes Cap1, even when it is zero; an uncaptured one
    ''' falls through to the first non-zero of Cap2 and Cap3, or stays unchanged.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If Not mCONCEPTOS.Item("57").Cap1 = 0 Or mCONCEPTOS.Item("57").Capturado Then
                    mCONCEPTOS.Item("57").Total = mCONCEPTOS.Item("57").Cap1
                ElseIf Not mCONCEPTOS.Item("57").Cap2 = 0 Then
                    mCONCEPTOS.Item("57").Total = mCONCEPTOS.Item("57").Cap2
                ElseIf Not mCONCEPTOS.Item("57").Cap3 = 0 Then
                    mCONCEPTOS.Item("57").Total = mCONCEPTOS.Item("57").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Union dues (code 58).
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                With mPERIODO
                    If mCONCEPTOS.Item("58").Capturado Then
                        If mCONCEPTOS.Item("58").Cap1 <> 0 Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        Else
                            mCONCEPTOS.Item("58").Total = 0
                        End If
                    Else
                        ' When not captured, the dues are charged only in month-end periods, to SA
                        ' workers whose concept 01 total is positive; otherwise the total is left
                        ' unchanged.
                        If .IsMesFin Then
                            If mTRABAJADOR.TipoTrabajador.Trim = "SA" And _
                               mCONCEPTOS.Item("01").Total > 0 Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Union registration fee (code 58A).
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If mCONCEPTOS.Item("58A").Capturado Then
                    If mCONCEPTOS.Item("58A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                    Else
                        mCONCEPTOS.Item("58A").Total = 0
                    End If
                Else
                    ' The fee applies to SA workers with no perceptions accumulated this year who
                    ' were hired after the period's starting cut date and whose last movement is
                    ' A. And evaluates every operand, so the annual PERC item is read for every
                    ' worker.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" And _
                        mANUALES.Item("PERC").AcumuladoAnual = 0 And _
                        mTRABAJADOR.FechaIngreso > mPERIODO.FechaCorteInicial And _
                        mTRABAJADOR.UltimoMovimiento = "A" Then
                        mCONCEPTOS.Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Extraordinary union dues (code 58B).
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                With mPERIODO
                    If mCONCEPTOS.Item("58B").Capturado Then
                        If mCONCEPTOS.Item("58B").Cap1 <> 0 Then
                            mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                        Else
                            mCONCEPTOS.Item("58B").Total = 0
                        End If
                    Else
                        ' Unlike code 58, this has no month-end condition: every period with a
                        ' positive 01 total for an SA worker is charged the fixed 2.5 written
                        ' here.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" And _
                           mCONCEPTOS.Item("01").Total > 0 Then
                            mCONCEPTOS.Item("58B").Total = 2.5
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Cafeteria deduction (code 59), charged per day from the minimum wage.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                With mTRABAJADOR
                    With mPERIODO

                        Dim DiasMes As Integer
                        Dim TopeMensual As Double

                        TopeMensual = (gPARAMS02.SalarioMinimoDf * 2) * 1.2

                        If mCONCEPTOS.Item("59").Capturado Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else

                            ' DiasMes is an Integer, so a fractional day sum is rounded when it is
                            ' assigned.
                            DiasMes = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total

                            ' For example, a minimum wage of 200 and 15 days give 200 * 0.2 * 15 =
                            ' 600.
                            mCONCEPTOS.Item("59").Total = gPARAMS02.SalarioMinimoDf * 0.2 * DiasMes

                        End If

                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Union life-insurance deduction (code 60).
    ''' </summary>
    Public Function d_60_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try

                If mCONCEPTOS.Item("60").Capturado Then
                    If mCONCEPTOS.Item("60").Cap1 <> 0 Then
                        mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap1
                    Else
                        mCONCEPTOS.Item("60").Total = 0
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                        ' A flat amount applies when any valid, vacation or pending day exists,
                        ' however few.
                        If mCONCEPTOS.Item("DVIG").Total + _
                                mCONCEPTOS.Item("DVAC").Total + _
                                    mCONCEPTOS.Item("DPEND").Total > 0 Then
                            mCONCEPTOS.Item("60").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_60_SEGVIDAMONT_() : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Code 60A takes the first non-zero of Cap1, Cap2 and Cap3 with no Capturado check; if all are
    ''' zero, the total is unchanged.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If Not mCONCEPTOS.Item("60A").Cap1 = 0 Then
                    mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                ElseIf Not mCONCEPTOS.Item("60A").Cap2 = 0 Then
                    mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap2
                ElseIf Not mCONCEPTOS.Item("60A").Cap3 = 0 Then
                    mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Code 60B follows the same first-non-zero capture rule as 60A.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If Not mCONCEPTOS.Item("60B").Cap1 = 0 Then
                    mCONCEPTOS.Item("60B").Total = mCONCEPTOS.Item("60B").Cap1
                ElseIf Not mCONCEPTOS.Item("60B").Cap2 = 0 Then
                    mCONCEPTOS.Item("60B").Total = mCONCEPTOS.Item("60B").Cap2
                ElseIf Not mCONCEPTOS.Item("60B").Cap3 = 0 Then
                    mCONCEPTOS.Item("60B").Total = mCONCEPTOS.Item("60B").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Salary advance (code 61): Cap1 counts days at the daily wage and Cap2 adds a fixed amount.
    ''' For example, 300 * 3 + 100 = 1000. The total is overwritten on every call, so zero captures
    ''' yield 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                With mTRABAJADOR
                    mCONCEPTOS.Item("61").Total = .SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2

                End With
            Catch ex As Exception
                MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Savings-fund loan repayment (code 62).
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim vMontoAbono As Double
        Dim mDescuento As CLS_SALDOS
        With mCONCEPTOS
            Try
                ' Only a positive Cap1 is charged; zero or negative input sets the total to 0.
                If mCONCEPTOS.Item("62").Cap1 > 0 Then
                    mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
                Else
                    mCONCEPTOS.Item("62").Total = 0
                End If
            Catch ex As Exception
                MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
            End Try
        End With
    End Function

#End Region


End Class
