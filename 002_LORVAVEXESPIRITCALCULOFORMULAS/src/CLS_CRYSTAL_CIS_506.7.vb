' Computes tax withholding, subsidy, credit and related payroll concepts for one worker and
' period, reading and writing Total, Cap1-Cap3, Capturado, Exento, Gravado and Saldo on a shared
' collection of concepts keyed by code strings. Most methods follow one pattern: a computed Total
' is written first, then a manually captured value replaces it, taking the first nonzero of Cap1,
' Cap2, Cap3 or just Cap1 when Capturado is set. Several results depend on totals other methods or
' earlier steps have already written, such as 01A for 51G and 51J, 51J for 51F, and DNOM, DPEND
' and PGR1 for the main withholding. Any exception is shown in a message box and swallowed, so the
' concepts are left as far as the method got.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.RECURSOS
Imports LORVAVEX.ESPIRIT.RECURSOS.CONSTANTES

Partial Public Class CLS_CRYSTAL_CIS_506

    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the period's taxable income to a monthly base, looks up three tables with it, and
    ''' scales the tax, subsidy and credit back to the paid days before netting them into 51
    ''' (positive) or 51A (zero or negative). No Return is reached, so callers always get Nothing;
    ''' the results live only in the concept collection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
        Dim Concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim Periodo As CLS_PERIODO = mPERIODO

        Try

            Dim DiasPeriodos As Double = gPARAMS02.DiasProyecta
            ' The projection factor is the fixed 30.4166 from here on, and every monthly amount
            ' below is divided by this same value to return to the period, so the two scalings
            ' cancel apart from the table lookup.
            DiasPeriodos = 30.4166

            Dim TotalDepotismo As Double = Concepto("DNOM").Total + Concepto("DPEND").Total
            ' The period income is projected to a month: taxable income over the paid days (DNOM
            ' plus DPEND) times 30.4166. Example: 3000 over 15 days gives 6083.32. With zero days
            ' the base is taken as zero, so the period amounts come out as zero.
            Dim BaseGravable As Double = (Concepto("PGR1").Total) / TotalDepotismo * DiasPeriodos
            ' A captured PGR1 overrides its computed Total before the base is rebuilt. Only the
            ' first nonzero of Cap1, Cap2, Cap3 is used, and no Capturado check applies here,
            ' unlike IMP1 and 51.
            If Concepto("PGR1").Cap1 <> 0 Then
                Concepto("PGR1").Total = Concepto("PGR1").Cap1
                BaseGravable = (Concepto("PGR1").Total) / TotalDepotismo * DiasPeriodos
            ElseIf Concepto("PGR1").Cap2 <> 0 Then
                Concepto("PGR1").Total = Concepto("PGR1").Cap2
                BaseGravable = (Concepto("PGR1").Total) / TotalDepotismo * DiasPeriodos
            ElseIf Concepto("PGR1").Cap3 <> 0 Then
                Concepto("PGR1").Total = Concepto("PGR1").Cap3
                BaseGravable = (Concepto("PGR1").Total) / TotalDepotismo * DiasPeriodos
            End If
            ' Dividing a Double by zero days gives Infinity or NaN rather than an exception, so
            ' this reset must come after all four divisions above and before the table lookups.
            If TotalDepotismo = 0 Then BaseGravable = 0

            ' All three table rows are chosen by the same monthly base, so the tax, subsidy and
            ' credit always belong to the same income bracket.
            Dim TablaImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
            Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravable)
            Dim CreditoEmpleo As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)

            '   [5]
            Dim LimiteInferior As Double = TablaImpuestos.LimiteInferior
            Dim CuotaFija As Double = TablaImpuestos.CuotaFija
            Dim Excedente As Double = TablaImpuestos.Excedente / 100
            ' Excedente is stored as a percentage and divided by 100 above. Example: base 6083.32,
            ' lower limit 5000, rate 10 and fixed fee 300 give (1083.32 * 0.10) + 300 = 408.33
            ' monthly.
            Dim MontoImpuestos As Double = ((BaseGravable - LimiteInferior) * Excedente) + CuotaFija
            ' Back to the period: 408.33 / 30.4166 * 15 days gives about 201.37. A captured IMP1
            ' may replace this next, but only when Capturado is set and one Cap is nonzero.
            Concepto("IMP1").Total = MontoImpuestos / DiasPeriodos * TotalDepotismo

            If Concepto("IMP1").Capturado = True Then
                If Concepto("IMP1").Cap1 <> 0 Then
                    Concepto("IMP1").Total = Concepto("IMP1").Cap1
                ElseIf Concepto("IMP1").Cap2 <> 0 Then
                    Concepto("IMP1").Total = Concepto("IMP1").Cap2
                ElseIf Concepto("IMP1").Cap3 <> 0 Then
                    Concepto("IMP1").Total = Concepto("IMP1").Cap3
                End If
            End If

            '   [6]
            Dim LimiteInferior6 As Double = TablaSubsidio.LimiteInferior
            Dim CuotaFija6 As Double = TablaSubsidio.CuotaFija
            Dim Excedente6 As Double = TablaSubsidio.Excedente / 100
            ' The subsidy multiplies the tax-table rate (Excedente) and the subsidy-table rate
            ' (Excedente6) on the excess over the subsidy row's lower limit, adds that row's fixed
            ' fee, and scales the sum by the global subsidy factor.
            Dim MontoSubsidio As Double = ((((BaseGravable - LimiteInferior6) * Excedente) * Excedente6) + CuotaFija6) * gPARAMS02.FactorSubcidio
            Concepto("SUBS").Total = MontoSubsidio / DiasPeriodos * TotalDepotismo

            '[6]
            Concepto("SUBN").Total = ((((BaseGravable - LimiteInferior6) * Excedente) * Excedente6) + CuotaFija6 - MontoSubsidio) / DiasPeriodos * TotalDepotismo

            '   [7]
            Dim CuotaFija7 As Double = CreditoEmpleo.CuotaFija

            ' The credit takes only the fixed fee of its table row, prorated to the paid days; no
            ' lower limit or rate applies.
            Concepto("CRED").Total = CuotaFija7 / DiasPeriodos * TotalDepotismo

            ' CRED overrides apply without a Capturado check, so any nonzero Cap replaces the
            ' prorated credit before netting.
            If Concepto("CRED").Cap1 <> 0 Then
                Concepto("CRED").Total = Concepto("CRED").Cap1
            ElseIf Concepto("CRED").Cap2 <> 0 Then
                Concepto("CRED").Total = Concepto("CRED").Cap2
            ElseIf Concepto("CRED").Cap3 <> 0 Then
                Concepto("CRED").Total = Concepto("CRED").Cap3
            End If

            ' Net withholding is the tax minus subsidy and credit, all after their overrides.
            ' Example: IMP1 500, SUBS 200, CRED 400 gives -100.
            Dim ImpuestosRetenidos As Double = Concepto("IMP1").Total - (Concepto("SUBS").Total + Concepto("CRED").Total)

            ' Only one of 51 and 51A is nonzero: -100 puts 0 in 51 and -100 in 51A, while exactly
            ' 0 puts 0 in both.
            If ImpuestosRetenidos > 0 Then
                Concepto("51").Total = ImpuestosRetenidos
                Concepto("51A").Total = 0
            Else
                Concepto("51").Total = 0
                Concepto("51A").Total = ImpuestosRetenidos
            End If

            ' 51 honors captures only when Capturado is set, but 51A below takes any nonzero Cap
            ' regardless of it, so a stale Cap on 51A always wins.
            If Concepto("51").Capturado = True Then
                If Concepto("51").Cap1 <> 0 Then
                    Concepto("51").Total = Concepto("51").Cap1
                ElseIf Concepto("51").Cap2 <> 0 Then
                    Concepto("51").Total = Concepto("51").Cap2
                ElseIf Concepto("51").Cap3 <> 0 Then
                    Concepto("51").Total = Concepto("51").Cap3
                End If
            End If
            If Concepto("51A").Cap1 <> 0 Then
                Concepto("51A").Total = Concepto("51A").Cap1
            ElseIf Concepto("51A").Cap2 <> 0 Then
                Concepto("51A").Total = Concepto("51A").Cap2
            ElseIf Concepto("51A").Cap3 <> 0 Then
                Concepto("51A").Total = Concepto("51A").Cap3
            End If

        Catch ex As Exception
            ' The worker's key is included so a failure during a batch can be traced; the concepts
            ' keep whatever values were written before the error.
            MessageBox.Show("d_51_ISPT_SA_ (" & Trab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    'Reglamento 113 5/6
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim DiasPeriodos As Integer

        ' Three separate tax objects are kept so the base tax (Impuesto) stays available while
        ' each extra amount is taxed on its own object; ImpuestoConIndem is reused for concepts 21
        ' and 29, and its ISPT is read right after each call, before it is overwritten.
        Dim Impuesto As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ImpuestoConIndem As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ImpuestoSin489 As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try

            Dim impuestoSin90 As Double
            Dim impuestoSin90_20 As Double
            Dim impuestoSin90_p As Double

            Dim Prima As Double
            Dim ImpuestoPrima As Double
            Dim ImpuestoTotalPrima As Double

            Dim ImpuestoSinHorasExtras As Double

            Dim Suma As Double

            'Otras variables
            Dim ProporcionRet As Double

            'Para el 20
            Dim Sueldo20Sin_EX As Double

            Dim ImpuestoPeriodo20 As Double

            impuestoSin90_p = 0
            impuestoSin90 = 0
            impuestoSin90_20 = 0
            ImpuestoSinHorasExtras = 0

            ' The method always works on a 30-day month; the worker's daily salary times 30 is the
            ' base whose tax every extra amount is compared against.
            DiasPeriodos = 30

            Dim SueldoSinIMSS_SIN489 As Double = mTRABAJADOR.SueldoDiario * DiasPeriodos

            Impuesto.CalculoReglamento113SinSubsEmp_(SueldoSinIMSS_SIN489)

            ' Only concepts whose Reglamento is 86 are taxed by this method; any other value
            ' leaves their share at zero.
            If Concepto("30").Reglamento = 86 Then

                ' A captured 51B takes its Cap1 as this share directly and skips the proportional
                ' calculation.
                If Concepto("51B").Capturado = True Then
                    impuestoSin90 = Concepto("51B").Cap1
                Else

                    '****************************************
                    'CALCULO DEL 89
                    '****************************************

                    Prima = (Concepto("30").Total - Concepto("EX30").Total)

                    'Encontrar impuesto con la Prima y sin IMSS
                    ImpuestoPrima = (Prima / 365) * DiasPeriodos

                    'Encontrar impuesto total de Prima y sueldo sin IMSS
                    ImpuestoTotalPrima = SueldoSinIMSS_SIN489 + ImpuestoPrima

                    'buscar el ISPT de la Prima y el mensual en los parametros
                    ImpuestoSin489.CalculoReglamento113SinSubsEmp_(ImpuestoTotalPrima)

                    'Encontrar la Diferencia de Impuesto Total PRima menos Impuesto Sin Prima
                    Suma = ImpuestoSin489.ISPT - Impuesto.ISPT

                    ' A zero prorated share would divide by zero, so the share is set to zero
                    ' instead.
                    If ImpuestoPrima <> 0 Then
                        'sacar la proporcion de toda la prima
                        ProporcionRet = Suma / ImpuestoPrima
                        impuestoSin90 = Prima * ProporcionRet
                    Else
                        impuestoSin90 = 0
                    End If

                    ' If 890Z or 590Z is captured and either has a nonzero Cap1, this share is
                    ' dropped to zero. Or and And evaluate all operands, so both concepts must
                    ' exist in the collection.
                    If (Concepto("890Z").Capturado = True Or Concepto("590Z").Capturado = True) And (Concepto("890Z").Cap1 <> 0 Or Concepto("590Z").Cap1 <> 0) Then
                        impuestoSin90 = 0
                    End If
                End If
            Else
                impuestoSin90 = 0
            End If

            ' Concept 21 uses the same proportional method, with its exempt part EX21 subtracted
            ' first.
            If Concepto("21").Reglamento = 86 Then
                '****************************************
                'CALCULO DEL 20
                '****************************************
                Sueldo20Sin_EX = (Concepto("21").Total - Concepto("EX21").Total)

                'Encontrar impuesto con la Prima y sin IMSS
                ImpuestoPeriodo20 = (Sueldo20Sin_EX / 365) * DiasPeriodos

                'Encontrar impuesto total de Prima y sueldo sin IMSS
                ImpuestoTotalPrima = SueldoSinIMSS_SIN489 + ImpuestoPeriodo20

                'buscar el ISPT de la Prima y el mensual en los parametros
                ImpuestoConIndem.CalculoReglamento113SinSubsEmp_(ImpuestoTotalPrima)

                'Encontrar la Diferencia de Impuesto Total PRima menos Impuesto Sin Prima
                Suma = ImpuestoConIndem.ISPT - Impuesto.ISPT

                If ImpuestoPeriodo20 <> 0 Then
                    'sacar la proporcion de toda la prima
                    ProporcionRet = Suma / ImpuestoPeriodo20
                    impuestoSin90_20 = Sueldo20Sin_EX * ProporcionRet
                Else
                    impuestoSin90_20 = 0
                End If
            Else
                impuestoSin90_20 = 0
            End If

            '****************************************
            'CALCULO DEL 29
            '****************************************
            'el valor sin prima nadamas hay que sacarlo entre el periodo por los dias y ese valor es el que se le suma al impuesto almacenado
            If Concepto("29").Reglamento = 86 Then


                ' Concept 29 is taken whole; no exempt amount is subtracted, unlike concepts 30
                ' and 21.
                Sueldo20Sin_EX = (Concepto("29").Total)

                'Encontrar impuesto con la Prima y sin IMSS
                ImpuestoPeriodo20 = (Sueldo20Sin_EX / 365) * DiasPeriodos

                'Encontrar impuesto total de Prima y sueldo sin IMSS
                ImpuestoTotalPrima = SueldoSinIMSS_SIN489 + ImpuestoPeriodo20

                'buscar el ISPT de la Prima y el mensual en los parametros
                ImpuestoConIndem.CalculoReglamento113SinSubsEmp_(ImpuestoTotalPrima)

                'Encontrar la Diferencia de Impuesto Total PRima menos Impuesto Sin Prima
                Suma = ImpuestoConIndem.ISPT - Impuesto.ISPT

                If ImpuestoPeriodo20 <> 0 Then
                    'sacar la proporcion de toda la prima
                    ProporcionRet = Suma / ImpuestoPeriodo20
                    impuestoSin90_p = Sueldo20Sin_EX * ProporcionRet
                Else
                    impuestoSin90_p = 0
                End If
            Else
                impuestoSin90_p = 0
            End If


            '****************************************
            'CALCULO DEL 51
            '****************************************

            If Concepto("51B").Capturado = True Then
                ' A captured 51B keeps its Cap1 as-is, even negative; only the computed sum is
                ' clamped at zero.
                Concepto("51B").Total = Concepto("51B").Cap1
            Else
                ' ImpuestoSinHorasExtras is set to zero above and never changed, so the sum is the
                ' three proportional shares.
                Concepto("51B").Total = impuestoSin90 + impuestoSin90_20 + impuestoSin90_p + (ImpuestoSinHorasExtras)
                If Concepto("51B").Total < 0 Then Concepto("51B").Total = 0
            End If

            ' A period flagged special but not special2 clears 51A, 51, IMP1 and CRED. These stay
            ' zero only if nothing such as d_51_ISPT_SA_ recomputes them after this method.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                Concepto("51A").Total = 0
                Concepto("51").Total = 0
                Concepto("IMP1").Total = 0
                Concepto("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CIS_506.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    'REGLAMENTO 79 x => 51
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Uses the month's effective rate: the tax on a full month's salary divided by that
        ' salary, applied to the monthly PGR3 total. The result goes to 51C, or, when negative,
        ' its absolute value goes to 800 and 51C is zeroed.
        Dim DiasTrabajado As Integer
        Dim SueldoMensual As Double
        Dim TasaImpuestos As Double = 0.0
        Dim PgrMensual As Double
        Dim ImpProvision As Double
        Dim ImpuestoIMSS As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try

            Dim miConcepto As CLS_CONCEPTO = mCONCEPTOS("51C")
            ' A captured 51C takes the first nonzero Cap, and all three at zero set it to zero
            ' instead of computing it.
            If miConcepto.Capturado = True Then
                If miConcepto.Cap1 <> 0 Then
                    miConcepto.Total = miConcepto.Cap1
                ElseIf miConcepto.Cap2 <> 0 Then
                    miConcepto.Total = miConcepto.Cap2
                ElseIf miConcepto.Cap3 <> 0 Then
                    miConcepto.Total = miConcepto.Cap3
                Else
                    miConcepto.Total = 0
                End If
            Else

                ' The month length comes from the period's start date, so February gives 28 or 29
                ' days and a period spanning two months still uses the first one.
                DiasTrabajado = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                SueldoMensual = mTRABAJADOR.SueldoDiario * DiasTrabajado

                ImpuestoIMSS.CalculoReglamento113SinSubsEmp_(SueldoMensual)

                ' Example: daily salary 500 in a 31-day month gives 15500; a tax of 1550 gives a
                ' rate of 0.1, and a PGR3 of 2000 gives a provision of 200.
                TasaImpuestos = ImpuestoIMSS.ISPT / SueldoMensual

                PgrMensual = mCONCEPTOS("PGR3").Total

                ImpProvision = PgrMensual * TasaImpuestos

                If ImpProvision < 0 Then
                    mCONCEPTOS("800").Total = ImpProvision * -1
                    miConcepto.Total = 0
                Else
                    miConcepto.Total = ImpProvision
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

        Return Nothing

    End Function

    'Ajuste Anual de impuesto a FAVOR => 51D
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Moves a captured annual adjustment in 51D into 890Z (negative Cap1, stored as positive)
        ' or 590Z (positive Cap1), then fully clears 51D, including Capturado. A second run
        ' therefore does nothing, and later methods that read 51D see it as not captured.
        Try

            Dim miConcepto As CLS_CONCEPTO = mCONCEPTOS("51D")

            If miConcepto.Capturado = True Then
                If miConcepto.Cap1 <> 0 Then
                    If miConcepto.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = (miConcepto.Cap1 * -1)
                    ElseIf miConcepto.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = miConcepto.Cap1
                    End If
                End If

                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0

                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False

            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

        Return Nothing

    End Function

    'AJUSTE DE ISPT 51B [CONSTRUYE TOTAL DE 51B]
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Any nonzero Cap on 51B replaces its Total without a Capturado check; with all three at
        ' zero the existing Total is left untouched.
        Try
            Dim Concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Concepto("51B").Cap1 <> 0 Then
                Concepto("51B").Total = Concepto("51B").Cap1
            ElseIf Concepto("51B").Cap2 <> 0 Then
                Concepto("51B").Total = Concepto("51B").Cap2
            ElseIf Concepto("51B").Cap3 <> 0 Then
                Concepto("51B").Total = Concepto("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    'AJUSTE POR CREDITO AL SALARIO POR RESPETO A LOS SALDOS
    'AJUSTE DE ISPT
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' A captured 51C uses Cap1 or zero. Otherwise every balance entry for 51C adds to the
        ' concept's Total: the discount when it leaves something owing, else the whole remaining
        ' balance.
        Dim mSALDO As CLS_SALDOS
        Dim mSALDODES As Double

        Try

            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' Example: balance 1000 and discount 300 add 300 and leave 700;
                            ' balance 200 and discount 300 add 200 and leave 0.
                            mSALDODES = mSALDO.Saldo - mSALDO.Descuento
                            With mCONCEPTOS("51C")
                                ' Total is accumulated onto whatever it already held, while Saldo
                                ' is overwritten, so with several 51C entries Saldo reflects only
                                ' the last one.
                                .Total += IIf(mSALDODES > 0, mSALDO.Descuento, mSALDO.Saldo)
                                mCONCEPTOS("51C").Saldo = IIf(mSALDODES > 0, mSALDODES, 0)
                            End With
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function


    'ComplementoSubsidioEmpleo
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Any nonzero Cap on 51E, checked in Cap1, Cap2, Cap3 order, replaces its Total; otherwise
        ' the Total set elsewhere stays.
        Try
            'Saca el subsidio negativo del anterior
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function

    'ISR POR RLISR ART 148-142
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' When 51B is captured its Cap1 replaces the Total, otherwise the Total is kept; either
        ' way its Exento and Gravado are zeroed so it adds nothing to the exempt or taxable bases.
        Try

            With mCONCEPTOS

                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try

    End Function

    'ISR INDEMNIZACION => 51C
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same capture-and-clear pattern for 51C: Cap1 wins only when captured, and Exento and
        ' Gravado are always zeroed.
        Try

            With mCONCEPTOS

                If .Item("51C").Capturado = True Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function


    'ISR AJUSTE ANUAL => 51D
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern for 51D. Run after d_51D_AjusteAnualIspt, Capturado is already false, so
        ' the Total is kept as it was.
        Try

            With mCONCEPTOS

                If .Item("51D").Capturado = True Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try

    End Function

    'AJUSTE AL SUBSIDIOA L EMPLEO MES ANTERIOR => 51E
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern for 51E: a captured Cap1 replaces the Total, and Exento and Gravado are
        ' always zeroed.
        Try

            With mCONCEPTOS

                If .Item("51E").Capturado = True Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try

    End Function

    'ISR HONORARIOS [51G] ======================================================================================================================
    Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' The withholding is a flat 10% of 01A, so 01A must already be computed; example: 5000
        ' gives 500. Any capture on 51G is overwritten.
        Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
        Dim Concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim Periodo As CLS_PERIODO = mPERIODO
        Dim Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
        Try

            Dim Honorarios As Double
            Dim Impuesto As Double

            Honorarios = Concepto("01A").Total

            Impuesto = Honorarios * 0.1

            Concepto("51G").Total = Impuesto

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function

    'ISR RET. HON. ASIMILABLES 51H ======================================================================================================

    Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same capture-and-clear pattern for 51H; without a capture its Total stays as set
        ' elsewhere.
        Try

            With mCONCEPTOS

                If .Item("51H").Capturado = True Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try

    End Function

    'AJUSTE MENSUAL SUBSIDIO E => 51I

    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same capture-and-clear pattern for 51I; Exento and Gravado are zeroed whether or not it
        ' is captured.
        Try

            With mCONCEPTOS

                If .Item("51I").Capturado = True Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try

    End Function

    'IVA CAUSADO [51J] HONORARIOS ===============================================================================================
    Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Uncaptured, 51J is 16% of 01A with its sign flipped; example: 5000 gives -800. Exento
        ' and Gravado are always zeroed.
        Try

            With mCONCEPTOS

                If .Item("51J").Capturado = True Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try

    End Function

    'IVA RETENIDO [51F] HONORARIOS ===============================================================================================
    Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Uncaptured, 51F is two thirds of 51J with its sign flipped, so 51J must run first;
        ' example: 51J of -800 gives about 533.33.
        Try

            With mCONCEPTOS

                If .Item("51F").Capturado = True Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = (.Item("51J").Total / 3) * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try

    End Function

End Class
