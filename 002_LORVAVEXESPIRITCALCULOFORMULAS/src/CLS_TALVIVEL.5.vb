' Payroll formulas for one worker and one period. Each method reads and writes the Total of
' concepts kept in a shared concept collection keyed by code. The tax path runs d_51_ISPT_SA_,
' which fills IMP1, SUBS, SUBN and CRED and then splits the net result into 51 or 51A. The later
' methods fill 51B, 51C, 51D, 51E, the IMSS quota 52, vouchers 53, savings 54 and alimony 55, and
' 55 reads the PERC, 51, 51A and 52 totals, so those must already be set. In most methods a
' captured amount (Cap1, then Cap2, then Cap3) replaces the computed Total. Each method catches
' its own exceptions and shows them in a message box.
Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_FILTROS
Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Overridable income-tax formula. It projects the period's PGR1 perceptions to a month, looks
    ''' up the 113, 114 and 115 table rows for that projected amount, and computes tax, subsidy and
    ''' credit for the projected month. It then scales each result back to the period's days and
    ''' nets them into 51 or 51A. Example: PGR1 = 15000 over 15 days gives 1000 per day, times
    ''' 30.4166 = 30416.6 projected perceptions. That amount selects every table row used below.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ISPT SIN FONACOT SIN COSPARP
        '((A-Limite inferior indicado en la tabla) * tasa + cuota fija)/Dias proyecta
        'A = Percepciones PROYECTADAS
        'D = IMP1-(F+G)
        'F = (A-Limite inferior indicado en la tabla de subsidio) * tasa * Factor
        'G = Cuota fija
        Dim N_Percepciones As Double
        Dim mCol_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim N_Dias As Double, N_DiasProyecta As Double
        Dim N_Renglon As Double, N_Fonacot As Double, N_Subsidio As Double
        Dim mTABLA_ISPT_113 As CLS_TABLAS_IMPUESTOS
        Dim mTABLA_ISPT_114 As CLS_TABLAS_IMPUESTOS, mTABLA_ISPT_115 As CLS_TABLAS_IMPUESTOS
        Dim mPERIODOc As CLS_PERIODO
        Dim N_Monto1 As Double, N_Monto2 As Double, N_Monto3 As Double, N_Monto4 As Double
        Dim N_Monto5 As Double, N_Monto6 As Double, N_Monto7 As Double
        Dim mTRABAJADORc As CLS_TRABAJADORc

        Try
            mTRABAJADORc = mTRABAJADOR
            mCol_Conceptos = mCONCEPTOS
            mPERIODOc = mPERIODO

            '----------------------PARAMETROS DE CALCULO TALVIVEL.

            'Valida los dias a considerar para la proyección de percepciones
            N_DiasProyecta = gPARAMS02.DiasProyecta

            '----------DIAS PROYECTAR ver 3.1.15.1

            N_DiasProyecta = 30.4166
            '-----------------------------------------------------------------------

            'Dias del periodo = Dias de nomina + Dias pendientes
            N_Dias = mCol_Conceptos("DNOM").Total + mCol_Conceptos("DPEND").Total
            ' The parameter value read above is overwritten by the fixed 30.4166, so every
            ' projection here uses that figure. If DNOM plus DPEND is zero, the Double division
            ' gives Infinity or NaN rather than raising an exception.
            N_Percepciones = (mCol_Conceptos("PGR1").Total / N_Dias) * N_DiasProyecta

            'Importes capturados
            If mCol_Conceptos("PGR1").Cap1 <> 0 Then
                ' The first nonzero of Cap1, Cap2 and Cap3 replaces PGR1's Total in the shared
                ' collection, and the projection is redone from it. Unlike IMP1 and 51, this
                ' override does not check Capturado, so any nonzero capture wins.
                mCol_Conceptos("PGR1").Total = mCol_Conceptos("PGR1").Cap1
                N_Percepciones = (mCol_Conceptos("PGR1").Total / N_Dias) * N_DiasProyecta
            ElseIf mCol_Conceptos("PGR1").Cap2 <> 0 Then
                mCol_Conceptos("PGR1").Total = mCol_Conceptos("PGR1").Cap2
                N_Percepciones = (mCol_Conceptos("PGR1").Total / N_Dias) * N_DiasProyecta
            ElseIf mCol_Conceptos("PGR1").Cap3 <> 0 Then
                mCol_Conceptos("PGR1").Total = mCol_Conceptos("PGR1").Cap3
                N_Percepciones = (mCol_Conceptos("PGR1").Total / N_Dias) * N_DiasProyecta
            End If

            'TABLAS DE ISPT 113 Y 114
            mTABLA_ISPT_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(N_Percepciones)
            ' The three lookups all use the same projected monthly amount. The 114 row drives
            ' subsidy (SUBS and SUBN), and the 115 row supplies only the fixed fee used for CRED.
            mTABLA_ISPT_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(N_Percepciones)

            'TABLAS DE SUBSIDIO
            mTABLA_ISPT_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(N_Percepciones)

            'D5 = ((A-Limite inferior indicado en la tabla) * tasa + cuota fija)/Dias proyecta
            N_Monto1 = mTABLA_ISPT_113.LimiteInferior
            ' Excedente is a percentage, so it is divided by 100. N_Renglon is then the excess
            ' over the 113 lower limit times that rate, plus the 113 fixed fee.
            N_Monto2 = mTABLA_ISPT_113.CuotaFija
            N_Monto3 = mTABLA_ISPT_113.Excedente / 100
            N_Renglon = ((N_Percepciones - N_Monto1) * N_Monto3) + N_Monto2

            ' Monthly tax is turned back into period tax by dividing by the projection days and
            ' multiplying by the period days. Example: N_Renglon 5000 over a 15-day period gives
            ' 5000 / 30.4166 × 15 ≈ 2465.76.
            mCol_Conceptos("IMP1").Total = (N_Renglon / N_DiasProyecta) * N_Dias
            ' The calculated IMP1 is replaced only when the concept is marked Capturado and one of
            ' its captures is nonzero. If all three captures are zero, the calculated value
            ' stands.
            If mCol_Conceptos("IMP1").Capturado Then
                If mCol_Conceptos("IMP1").Cap1 <> 0 Then
                    mCol_Conceptos("IMP1").Total = mCol_Conceptos("IMP1").Cap1
                ElseIf mCol_Conceptos("IMP1").Cap2 <> 0 Then
                    mCol_Conceptos("IMP1").Total = mCol_Conceptos("IMP1").Cap2
                ElseIf mCol_Conceptos("IMP1").Cap3 <> 0 Then
                    mCol_Conceptos("IMP1").Total = mCol_Conceptos("IMP1").Cap3
                End If
            End If

            'D6 = A-Limite inferior indicado en la tabla de subsidio * tasa / 100 *factor
            N_Monto5 = mTABLA_ISPT_114.LimiteInferior
            N_Monto6 = mTABLA_ISPT_114.CuotaFija
            N_Monto7 = mTABLA_ISPT_114.Excedente / 100
            ' Subsidy multiplies the excess over the 114 lower limit by both the 113 rate
            ' (N_Monto3) and the 114 rate, adds the 114 fixed fee, and scales the result by
            ' gPARAMS02.FactorSubcidio.
            N_Subsidio = (((N_Percepciones - N_Monto5) * N_Monto3 * N_Monto7) + N_Monto6) * gPARAMS02.FactorSubcidio

            ' SUBN below rebuilds the same unfactored subsidy and subtracts N_Subsidio, so it
            ' holds only the part removed by the factor. Example: unfactored 400 with factor 0.8
            ' gives 320 for SUBS and 80 for SUBN, each then prorated to the period days. With a
            ' factor of 1, SUBN is 0.
            mCol_Conceptos("SUBS").Total = (N_Subsidio / N_DiasProyecta) * N_Dias

            'SUBSIDIO NO ACREDITABLE
            mCol_Conceptos("SUBN").Total = ((((N_Percepciones - N_Monto5) * N_Monto3 * N_Monto7) + N_Monto6 - N_Subsidio) / N_DiasProyecta) * N_Dias

            'D7 = Cuota fija
            N_Monto4 = mTABLA_ISPT_115.CuotaFija
            ' Credit is only the 115 row's fixed fee, prorated like IMP1. The capture override
            ' that follows does not check Capturado.
            mCol_Conceptos("CRED").Total = (N_Monto4 / N_DiasProyecta) * N_Dias
            'Excedientes
            If mCol_Conceptos("CRED").Cap1 <> 0 Then
                mCol_Conceptos("CRED").Total = mCol_Conceptos("CRED").Cap1
            ElseIf mCol_Conceptos("CRED").Cap2 <> 0 Then
                mCol_Conceptos("CRED").Total = mCol_Conceptos("CRED").Cap2
            ElseIf mCol_Conceptos("CRED").Cap3 <> 0 Then
                mCol_Conceptos("CRED").Total = mCol_Conceptos("CRED").Cap3
            End If

            'D30 = (D5-(D6+D7)
            N_Fonacot = mCol_Conceptos("IMP1").Total - (mCol_Conceptos("SUBS").Total + mCol_Conceptos("CRED").Total)

            ' Net tax D30 = IMP1 − (SUBS + CRED). A positive result goes to 51 and clears 51A.
            ' Zero or negative goes to 51A as a negative amount and clears 51. Example: 2465.76 −
            ' (300 + 200) = 1965.76 into 51.
            If N_Fonacot > 0 Then

                mCol_Conceptos("51").Total = N_Fonacot
                mCol_Conceptos("51A").Total = 0
            Else
                mCol_Conceptos("51").Total = 0
                mCol_Conceptos("51A").Total = N_Fonacot
            End If

            'Excedientes
            If mCol_Conceptos("51").Capturado Then
                ' 51 is overridden only when Capturado is set, whereas 51A below accepts any
                ' nonzero capture. After both overrides, 51 and 51A can therefore both be nonzero.
                If mCol_Conceptos("51").Cap1 <> 0 Then
                    mCol_Conceptos("51").Total = mCol_Conceptos("51").Cap1
                ElseIf mCol_Conceptos("51").Cap2 <> 0 Then
                    mCol_Conceptos("51").Total = mCol_Conceptos("51").Cap2
                ElseIf mCol_Conceptos("51").Cap3 <> 0 Then
                    mCol_Conceptos("51").Total = mCol_Conceptos("51").Cap3
                End If
            End If

            If mCol_Conceptos("51A").Cap1 <> 0 Then
                mCol_Conceptos("51A").Total = mCol_Conceptos("51A").Cap1
            ElseIf mCol_Conceptos("51A").Cap2 <> 0 Then
                mCol_Conceptos("51A").Total = mCol_Conceptos("51A").Cap2
            ElseIf mCol_Conceptos("51A").Cap3 <> 0 Then
                mCol_Conceptos("51A").Total = mCol_Conceptos("51A").Cap3
            End If

        Catch ex As Exception
            ' The error is shown with the worker's Clave and swallowed. Totals assigned before the
            ' failure stay in the collection. The function has no return type and yields Nothing.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Regulation 86 tax on the taxable part of concepts 30 and 21, using an effective marginal
    ''' rate. Tax is computed on a monthly base of SueldoDiario × 30. It is computed again on that
    ''' base plus the monthly share (excess / 365 × 30) of each concept's non-exempt amount. The tax
    ''' difference divided by that share gives a rate, which is applied to the whole excess. The two
    ''' results are summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim N_ISPT01 As Double, N_ISPT02 As Double, N_ISPT03 As Double
        ' Three separate tax calculators are kept so that the base-salary result in mImpuestos01
        ' stays available for subtraction in both the 30 and the 21 branches.
        Dim mCol_Conceptos As CLS_COLLECTION_CONCEPTOS, mImpuestos01 As New CLS_IMPUESTOS
        Dim mImpuestos02 As New CLS_IMPUESTOS, N_Diff As Double, N_Diff2 As Double, N_DiasXmes As Integer
        Dim mImpuestos03 As New CLS_IMPUESTOS
        Dim N_TasaISPT As Double
        Dim N_BaseGravable01 As Double, N_BaseGravable02 As Double, N_BaseGravable03 As Double
        Dim N_BaseGravable04 As Double, N_BaseGravable05 As Double

        Try
            mCol_Conceptos = mCONCEPTOS

            'Tabla 113
            N_DiasXmes = 30

            'Base = Sueldo diario * dias del mes
            N_BaseGravable03 = mTRABAJADOR.SueldoDiario * N_DiasXmes

            'Determinar el calculo del ISPT para obtener la Tasa del ISPT
            mImpuestos01.CalculoReglamento113_(N_BaseGravable03)

            '51B. IMPUESTO ANUAL EXCENCIONES REGLAMENTO 86
            If mCol_Conceptos("30").Reglamento = 86 Then
                ' Priority order is: a captured 51B uses its Cap1 as is; otherwise a captured 51D
                ' with Cap3 = 1 (see d_51D_AjusteAnualIspt) uses 51D's Cap1. A captured 51D with
                ' any other Cap3 leaves N_ISPT01 at its default 0. Only when neither is captured
                ' is the rate calculation done.
                If mCol_Conceptos("51B").Capturado Then
                    'Si lo capturan respeta el importe capturado
                    N_ISPT01 = mCol_Conceptos("51B").Cap1
                ElseIf mCol_Conceptos("51D").Capturado Then
                    'Calculo anual
                    If mCol_Conceptos("51D").Cap3 = 1 Then
                        'Si lo capturan respeta el importe capturado
                        N_ISPT01 = mCol_Conceptos("51D").Cap1
                    End If
                Else
                    'Diferencia entre el total y lo exento
                    N_Diff = mCol_Conceptos("30").Total - mCol_Conceptos("EX30").Total
                    ' Example: SueldoDiario 500 gives base 15000. With 30 Total 20000 and EX30
                    ' 5000, the excess is 15000 and its monthly share is 15000 / 365 × 30 ≈
                    ' 1232.88. If the tax rises from 1500 to 1750, the rate is 250 / 1232.88 ≈
                    ' 0.2028, and N_ISPT01 ≈ 15000 × 0.2028 ≈ 3041.67.
                    N_BaseGravable01 = N_Diff / 365 * N_DiasXmes
                    N_BaseGravable02 = N_BaseGravable03 + N_BaseGravable01
                    'Calcula sobre la diferencia 
                    mImpuestos02.CalculoReglamento113_(N_BaseGravable02)
                    'Diferencia contra el ISPT de la base = Sueldo Diario * DiasXmes
                    N_ISPT03 = mImpuestos02.ISPT - mImpuestos01.ISPT
                    'Tasa
                    If N_BaseGravable01 <> 0 Then
                        ' The guard skips the division when the total equals the exempt amount,
                        ' since the share is then zero. If the exempt amount exceeds the total,
                        ' the share is negative and the rate and tax follow from that negative
                        ' share.
                        N_TasaISPT = N_ISPT03 / N_BaseGravable01
                        N_ISPT01 = N_Diff * N_TasaISPT
                    Else
                        N_ISPT01 = 0
                    End If
                End If
            Else
                N_ISPT01 = 0
            End If

            '21. AGUINALDO EXCENCIONES REGLAMENTO 86
            If mCol_Conceptos("21").Reglamento = 86 Then
                ' Aguinaldo (21) repeats the same steps against the same base tax in mImpuestos01.
                ' There is no capture override for it.
                N_Diff2 = mCol_Conceptos("21").Total - mCol_Conceptos("EX21").Total

                N_BaseGravable04 = N_Diff2 / 365 * N_DiasXmes
                N_BaseGravable05 = N_BaseGravable03 + N_BaseGravable04

                'Calcula sobre la diferencia 
                mImpuestos03.CalculoReglamento113_(N_BaseGravable05)
                'Diferencia contra el ISPT de la base = Sueldo Diario * DiasXmes
                N_ISPT03 = mImpuestos03.ISPT - mImpuestos01.ISPT
                'Tasa
                If N_BaseGravable04 <> 0 Then
                    N_TasaISPT = N_ISPT03 / N_BaseGravable04
                    N_ISPT02 = N_Diff2 * N_TasaISPT
                Else
                    N_ISPT02 = 0
                End If
            Else
                N_ISPT02 = 0
            End If

            'Suma de Impuesto FINIQUITO+AGUINALDO
            mCol_Conceptos("51B").Total = N_ISPT01 + N_ISPT02

            ' In special periods that are not also IsEspecial2, the ordinary tax concepts are
            ' zeroed so that only 51B carries tax. SUBS and SUBN are left as they were.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                '51A
                mCol_Conceptos("51A").Total = 0
                '51
                mCol_Conceptos("51").Total = 0
                'IMP1 and CRED
                mCol_Conceptos("IMP1").Total = 0
                mCol_Conceptos("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51C from the first nonzero capture when it is captured, or with 0 if all three
    ''' captures are zero. Otherwise the rate is the tax on SueldoDiario × the days in
    ''' FechaInicial's month, divided by that base, and it is applied to PGR3's Total. Example:
    ''' SueldoDiario 400 in a 28-day month gives base 11200. A tax of 1120 gives rate 0.10, and PGR3
    ''' 3000 yields 300.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim N_Base As Double, N_Diff As Double, N_Dias As Integer
        Dim falta As Double, N_Tasa As Double = 0
        Dim mImpuestos As New CLS_IMPUESTOS, N_31 As CLS_CONCEPTO

        Try
            N_31 = mCONCEPTOS("51C")

            If N_31.Capturado Then
                If N_31.Cap1 <> 0 Then
                    N_31.Total = N_31.Cap1
                ElseIf N_31.Cap2 <> 0 Then
                    N_31.Total = N_31.Cap2
                ElseIf N_31.Cap3 <> 0 Then
                    N_31.Total = N_31.Cap3
                Else
                    N_31.Total = 0
                End If
            Else
                N_Dias = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                N_Base = mTRABAJADOR.SueldoDiario * N_Dias
                mImpuestos.CalculoReglamento113_(N_Base)
                ' A zero SueldoDiario makes the base zero, and the Double division then gives NaN
                ' or Infinity instead of an exception.
                N_Tasa = mImpuestos.ISPT / N_Base

                N_Diff = mCONCEPTOS("PGR3").Total

                falta = N_Diff * N_Tasa
                N_31.Total = falta
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 51D is changed. With Cap3 = 0, Total takes Cap1. With any other Cap3, Total
    ''' is set to 0.01, while d_51x_REGLAMENTO_86_ separately reads 51D's Cap1 when Cap3 = 1. An
    ''' uncaptured 51D keeps its existing Total.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto As CLS_CONCEPTO = mCONCEPTOS("51D")
            If concepto.Capturado Then
                If concepto.Cap3 = 0 Then
                    concepto.Total = concepto.Cap1
                Else
                    concepto.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The first nonzero capture replaces 51B's Total without checking Capturado. If all three are
    ''' zero, the Total already set, for example by d_51x_REGLAMENTO_86_, is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCol_Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            mCol_Conceptos = mCONCEPTOS
            'IMPUESTO DEL MES
            If mCol_Conceptos("51B").Cap1 <> 0 Then
                mCol_Conceptos("51B").Total = mCol_Conceptos("51B").Cap1
            ElseIf mCol_Conceptos("51B").Cap2 <> 0 Then
                mCol_Conceptos("51B").Total = mCol_Conceptos("51B").Cap2
            ElseIf mCol_Conceptos("51B").Cap3 <> 0 Then
                mCol_Conceptos("51B").Total = mCol_Conceptos("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51C credit. A captured concept takes Cap1 or 0, ignoring Cap2 and Cap3. Otherwise every
    ''' balance whose ClaveConcepto is "51C" adds to the existing Total rather than resetting it.
    ''' The concept's Saldo is overwritten by each matching balance, so with several matches it
    ''' keeps the last one's remainder.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim ddif As Double, saldo As CLS_SALDOS
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not (mSALDOS Is Nothing) Then
                    For Each saldo In mSALDOS
                        If saldo.ClaveConcepto = "51C" Then
                            ' If the balance exceeds the discount, the discount is added and the
                            ' rest remains as Saldo. Otherwise the whole balance is added and
                            ' Saldo becomes 0. Example: Saldo 1000, Descuento 300 adds 300 and
                            ' leaves 700. Saldo 200, Descuento 300 gives ddif −100, which adds 200
                            ' and leaves 0.
                            ddif = saldo.Saldo - saldo.Descuento
                            With mCONCEPTOS.Item("51C")
                                .Total = .Total + IIf(ddif > 0, saldo.Descuento, saldo.Saldo)
                            End With
                            mCONCEPTOS.Item("51C").Saldo = IIf(ddif > 0, ddif, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero capture replaces 51E's Total without checking Capturado. If all three are
    ''' zero, the existing Total is left unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCol_Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            mCol_Conceptos = mCONCEPTOS
            'COMPLEMENTO DEL SUBSIDIO CAPTURADO
            If mCol_Conceptos("51E").Cap1 <> 0 Then
                mCol_Conceptos("51E").Total = mCol_Conceptos("51E").Cap1
            ElseIf mCol_Conceptos("51E").Cap2 <> 0 Then
                mCol_Conceptos("51E").Total = mCol_Conceptos("51E").Cap2
            ElseIf mCol_Conceptos("51E").Cap3 <> 0 Then
                mCol_Conceptos("51E").Total = mCol_Conceptos("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker IMSS quota in 52. A capture overrides it; a SueldoIntegrado below 1.0452 ×
    ''' D_UMA_DIARIO gives 0. Otherwise it is the sum of five branch quotas, each equal to a salary
    ''' times a percentage rate times that branch's days. The rates come from the newest dbPORCIMSS
    ''' row dated on or before FechaInicial.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'QUINCENAL:
        '   DIAS SIN FALTAS (D10 - (D49 + D50 + D51))
        '   DIAS DE INCAPACIDAD/MATERNIDAD/VACACIONES/RIESGO (D49 + D50 + D51)

        Dim mCol_Conceptos_Manual As CLS_COLLECTION_CONCEPTOS
        Dim N_DifSemana As Integer, N_Form As Integer, N_DMA As Integer
        Dim mCol_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim N_Cesantia As Double
        Dim N_DS As Integer, N_DiasCS As Integer, N_DiasIncapacidad As Integer, N_DiasCot As Integer
        Dim N_DiasCV As Integer, N_DiasEM As Integer, N_DiasRT As Integer, N_DiasIV As Integer
        Dim N_DiasPD As Integer, N_Dias As Integer, N_DiasPeriodo As Integer
        Dim N_Excedente As Double, N_GastosMedicos As Double, N_InvyVida As Double
        Dim N_Conceptos2 As CLS_CONCEPTO, mPeriodoc As CLS_PERIODO
        Dim N_DVAC As Double, N_CVT As Double, N_PrimaRiesgo As Double, N_CRPT As Double
        Dim N_IVT As Double, N_PDT As Double, N_PrestacionesDinero As Double, N_MedicaEspecie As Double
        Dim N_Rowsd() As DataRow, N_Rowd As DataRow
        Dim N_SalarioIntegrado As Double, D_UMA_DIARIO As Double, N_SalarioMinimoXzona As Double
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim N_CVST As Integer, N_IVST As Integer, N_DIAS_COTIZADOS As Integer

        Try
            mCol_Conceptos = mCONCEPTOS
            mPeriodoc = mPERIODO
            mTRABAJADORc = mTRABAJADOR
            mCol_Conceptos_Manual = mANUALES
            ' This daily value is the unit for the 1.0452 threshold, the 3-unit excess and the IV
            ' and CV caps below.
            D_UMA_DIARIO = gPARAMS02.SalarioMinimoDf

            'NUEVA FORMA DE COTIZAR EN EL IMSS AGOSTO 2004
            N_SalarioMinimoXzona = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADORc, mPeriodoc)

            '--Dias del mes generador de la nomina
            N_Dias = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            'Dias acumulados del mes sin incapacidades
            N_DifSemana = mCol_Conceptos_Manual("DAUS").AcumuladoMensual
            ' Monthly accumulated DAUS days from the annual collection, minus the accumulated
            ' incapacity, maternity and DIAST days. The Integer variable rounds the Double totals
            ' to whole days.
            N_DifSemana = N_DifSemana - (mCol_Conceptos_Manual("DINCAP").AcumuladoMensual + _
                                         mCol_Conceptos_Manual("DIASM").AcumuladoMensual + _
                                         mCol_Conceptos_Manual("DIAST").AcumuladoMensual)

            If N_Form >= 7 Then
                N_DifSemana = N_DifSemana - 7
            Else
                N_DifSemana = 0
            End If

            'Dias Actuales del Corte
            N_DMA = mCol_Conceptos("DAUS").Total
            ' The same subtraction using the current cut's totals. N_DMA is also subtracted from
            ' the IV and CV day counts below.
            N_DMA = N_DMA - (mCol_Conceptos("DINCAP").Total + mCol_Conceptos("DIASM").Total + mCol_Conceptos("DIAST").Total)

            N_DIAS_COTIZADOS = N_DifSemana + N_DMA
            ' A negative day count is clamped to zero.
            N_DIAS_COTIZADOS = IIf(N_DIAS_COTIZADOS < 0, 0, N_DIAS_COTIZADOS)

            ' Period days are DVIG + DVAC + DPEND + DIASC + SEPD + DPXP. All five branch day
            ' counts start from this sum.
            N_DiasPeriodo = mCol_Conceptos("DVIG").Total + mCol_Conceptos("DVAC").Total + _
                            mCol_Conceptos("DPEND").Total + mCol_Conceptos("DIASC").Total + _
                            mCol_Conceptos("SEPD").Total + mCol_Conceptos("DPXP").Total

            'Si el mes tiene 31 dias se cotiza un dia extra al personal de confianza
            N_DS = 0
            ' The extra day applies only in a 31-day month, for TipoNomina 2, in IsMesFin periods,
            ' for workers whose TipoTrabajador starts with "C", and when PagoConfianza is on. It
            ' feeds N_DiasCot only.
            If N_Dias = 31 And mPERIODO.TipoNomina = 2 And mPERIODO.IsMesFin And _
               Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                N_DS = 1
            End If

            N_Conceptos2 = mCONCEPTOS("52")

            'Dias cotizados por ramo
            N_DiasEM = N_DiasPeriodo - (mCol_Conceptos("DINCAP").Total + mCol_Conceptos("DIASM").Total + mCol_Conceptos("DIAST").Total)
            ' EM, PD and RT use period days minus incapacity days, while IV and CV also subtract
            ' N_DMA. Example: 15 period days, DINCAP 2 and N_DMA 13 give 13 days for EM, PD and RT
            ' but 15 − 13 − 2 = 0 for IV and CV.
            N_DiasPD = N_DiasPeriodo - (mCol_Conceptos("DINCAP").Total + mCol_Conceptos("DIASM").Total + mCol_Conceptos("DIAST").Total)
            N_DiasRT = N_DiasPeriodo - (mCol_Conceptos("DINCAP").Total + mCol_Conceptos("DIASM").Total + mCol_Conceptos("DIAST").Total)
            N_DiasIV = N_DiasPeriodo - N_DMA - (mCol_Conceptos("DINCAP").Total + mCol_Conceptos("DIASM").Total + mCol_Conceptos("DIAST").Total)
            N_DiasCV = N_DiasPeriodo - N_DMA - (mCol_Conceptos("DINCAP").Total + mCol_Conceptos("DIASM").Total + mCol_Conceptos("DIAST").Total)

            If N_Conceptos2.Capturado Then
                ' Only a Cap1 capture is also added onto DNOM's Total. Cap2 and Cap3 set only 52,
                ' and all-zero captures force 52 to 0. In the capture and threshold branches, 52A
                ' is not touched.
                If N_Conceptos2.Cap1 <> 0 Then
                    N_Conceptos2.Total = N_Conceptos2.Cap1
                    With mCONCEPTOS("DNOM")
                        .Total = .Total + N_Conceptos2.Cap1
                    End With
                ElseIf N_Conceptos2.Cap2 <> 0 Then
                    N_Conceptos2.Total = N_Conceptos2.Cap2
                ElseIf N_Conceptos2.Cap3 <> 0 Then
                    N_Conceptos2.Total = N_Conceptos2.Cap3
                Else
                    N_Conceptos2.Total = 0
                End If
            Else
                If mTRABAJADORc.SueldoIntegrado < D_UMA_DIARIO * 1.0452 Then
                    mCol_Conceptos("52").Total = 0
                Else
                    'Aqui se toman en cuenta las vacaciones programadas
                    N_DVAC = (mCol_Conceptos("DVAC").Total * mCol_Conceptos("21").Total + mCol_Conceptos("30").Total) / 365

                    N_MedicaEspecie = (mCol_Conceptos("10").Total + mCol_Conceptos("19").Total + mCol_Conceptos("18").Total + mCol_Conceptos("17").Total + mCol_Conceptos("45").Total) / N_DiasPeriodo
                    N_SalarioIntegrado = mTRABAJADORc.SueldoIntegrado

                    'Calculo para IMSS
                    N_Rowsd = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If N_Rowsd.Length() > 0 Then
                        N_Rowd = N_Rowsd(0)
                        ' A DBNull column becomes 0. The cvst and ivst caps are stored in
                        ' Integers, so fractional caps are rounded.
                        N_PrimaRiesgo = IIf(Not IsDBNull(N_Rowd.Item("cpt")), N_Rowd.Item("cpt"), 0)
                        N_PDT = IIf(Not IsDBNull(N_Rowd.Item("pdt")), N_Rowd.Item("pdt"), 0)
                        N_CRPT = IIf(Not IsDBNull(N_Rowd.Item("crpt")), N_Rowd.Item("crpt"), 0)
                        N_IVT = IIf(Not IsDBNull(N_Rowd.Item("ivt")), N_Rowd.Item("ivt"), 0)
                        N_CVT = IIf(Not IsDBNull(N_Rowd.Item("cvt")), N_Rowd.Item("cvt"), 0)
                        N_CVST = IIf(Not IsDBNull(N_Rowd.Item("cvst")), N_Rowd.Item("cvst"), 0)
                        N_IVST = IIf(Not IsDBNull(N_Rowd.Item("ivst")), N_Rowd.Item("ivst"), 0)
                    End If

                    N_DiasCot = mCol_Conceptos("DVIG").Total + mCol_Conceptos("DVAC").Total + mCol_Conceptos("DPEND").Total + _
                                mCol_Conceptos("DIASC").Total + mCol_Conceptos("SEPD").Total + N_DS + mCol_Conceptos("DPXP").Total

                    N_DiasIncapacidad = mCol_Conceptos("DINCAP").Total + mCol_Conceptos("DIASM").Total + mCol_Conceptos("DIAST").Total

                    ' In biweekly periods with 15 or more incapacity days, the extra day is taken
                    ' back out of the contribution days.
                    If mPeriodoc.Categoria = "QUINCENAL" And N_DiasIncapacidad >= 15 Then
                        'Incapacidades por quincena
                        N_DiasCot = N_DiasCot - N_DS
                    End If

                    'DIAS COTIZADOS EN LA QUINCENA
                    N_DiasCS = mCol_Conceptos("DAUS").Total - N_DiasIncapacidad

                    N_DiasCot = IIf(N_DiasCot <= 0, 0, N_DiasCot)
                    N_DiasIncapacidad = IIf(N_DiasIncapacidad <= 0, 0, N_DiasIncapacidad)
                    N_DiasCS = IIf(N_DiasCS <= 0, 0, N_DiasCS)

                    If N_DiasCot < N_DiasIncapacidad + N_DiasCS Then
                        N_DiasIncapacidad = 0
                    End If

                    'Excedente de 3 UMA
                    N_Excedente = (N_SalarioIntegrado - D_UMA_DIARIO * 3) * (N_PrimaRiesgo / 100) * N_DiasEM
                    ' Excess quota = (SueldoIntegrado − 3 daily units) × cpt% × EM days. It turns
                    ' negative when the salary is at or below 3 units, hence the clamp. Example:
                    ' salary 500, unit 100, cpt 0.4, 15 days gives 200 × 0.004 × 15 = 12.
                    If N_Excedente < 0 Then
                        N_Excedente = 0
                    End If

                    ' Cash benefits use the pdt rate over PD days, and medical expenses use the
                    ' crpt rate over RT days, both on the full integrated salary with no cap.
                    N_PrestacionesDinero = N_SalarioIntegrado * (N_PDT / 100) * N_DiasPD
                    N_GastosMedicos = N_SalarioIntegrado * (N_CRPT / 100) * N_DiasRT

                    'Invalidez y vida con tope
                    If mTRABAJADORc.SueldoIntegrado >= N_IVST * D_UMA_DIARIO Then
                        ' A salary at or above N_IVST units is capped at N_IVST × the daily unit.
                        ' Example: salary 3000, unit 100, IVST 25 gives a base of 2500 instead of
                        ' 3000.
                        N_InvyVida = D_UMA_DIARIO * N_IVST * (N_IVT / 100) * N_DiasIV
                    Else
                        N_InvyVida = mTRABAJADORc.SueldoIntegrado * (N_IVT / 100) * N_DiasIV
                    End If

                    'Cesantia y vejez con tope
                    If mTRABAJADORc.SueldoIntegrado >= N_CVST * D_UMA_DIARIO Then
                        ' Same cap rule for cesantía and vejez, using N_CVST and the cvt rate over
                        ' CV days.
                        N_Cesantia = D_UMA_DIARIO * N_CVST * (N_CVT / 100) * N_DiasCV
                    Else
                        N_Cesantia = mTRABAJADORc.SueldoIntegrado * (N_CVT / 100) * N_DiasCV
                    End If

                    If N_Excedente < 0 Then
                        N_Excedente = 0
                    End If

                    'Total de Cuotas al IMSS
                    mCol_Conceptos("52").Total = N_Excedente + N_PrestacionesDinero + N_GastosMedicos + N_InvyVida + N_Cesantia
                    mCol_Conceptos("52A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 53 is captured, its Cap1 becomes the Total of both 53 and 45, so later readers of 45
    ''' see the captured amount. Otherwise 53 mirrors 45, which must already be set.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCol_Conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            mCol_Conceptos = mCONCEPTOS
            With mCol_Conceptos
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    '--Aqui se registra el total de vales de despensa
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 54 with a nonzero Cap1 sets both 54 and 54A. A captured 54 with Cap1 zero leaves
    ''' both unchanged. An uncaptured 54 makes both mirror 42's Total.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mCol_Conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            mCol_Conceptos = mCONCEPTOS
            With mCol_Conceptos
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 55 takes Cap1 directly. Otherwise the worker's basic kardex is loaded before the
    ''' pension calculation, which receives the PERC, 51, 51A and 52 totals. Those concepts must
    ''' therefore already be computed in this collection.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCol_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mPeriodoc As CLS_PERIODO, mTRABAJADORc As CLS_TRABAJADORc

        Try
            mTRABAJADORc = mTRABAJADOR
            mCol_Conceptos = mCONCEPTOS
            mPeriodoc = mPERIODO
            If mCol_Conceptos.Item("55").Capturado Then
                mCol_Conceptos.Item("55").Total = mCol_Conceptos.Item("55").Cap1
            Else
                'PENSIONES-CAPTURADAS--------
                mTRABAJADORc.LoadKardexBasico()
                mCol_Conceptos.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADORc.ClaveCompania, _
                                                                                         mTRABAJADORc.Clave, _
                                                                                         mPeriodoc.TipoNomina, _
                                                                                         mPeriodoc.Clave, _
                                                                                         mCol_Conceptos.Item("PERC").Total, _
                                                                                         mCol_Conceptos.Item("51").Total, _
                                                                                         mCol_Conceptos.Item("51A").Total, _
                                                                                         mCol_Conceptos.Item("52").Total, _
                                                                                         0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

End Class
