' Functions that compute the totals of named entries in a worker's collection of pay concepts,
' reading and writing each entry's Total, Exento, Gravado and capture fields by key. Keys and sign
' are fixed: perceptions ("PERC") minus deductions ("DEDU") form the net pay, which is routed to
' "TARJ", "CHEQ" or "TOTA" by the worker's TipoPago. Several functions read totals that others
' write: "EXEN" before the deductible split, and "CHEQ" before the foreign-currency entry "50".
' The caller must therefore run them in a fixed order. Each function catches its own exceptions
' and shows them in a message box instead of passing them on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_CIS_506
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_DATOS

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns nothing. The only effect is on the concept totals. PERC and DEDU must already hold
    ''' their final totals.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' For example, PERC 1000 and DEDU 250 give a net of 750. A negative net is routed
                ' as it is.
                Dim TOTAL_PAGO As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' All three outputs are cleared first, so only one of them holds the net
                ' afterwards. If TipoPago matches none of the three words, all three stay at 0.
                .Item("CHEQ").Total = 0 : .Item("TOTA").Total = 0 : .Item("TARJ").Total = 0

                ' The payment type is trimmed and upper-cased before comparing, so " tarjeta "
                ' also matches. An empty type matches nothing.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTAL_PAGO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTAL_PAGO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTAL_PAGO
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_. When any deduction exists, it also calls
    ''' CreaSobreGiro and records the shortfall in SGIRO.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONS_SG As Integer

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim TOTAL_PAGO As Double = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total

                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            ' The innermost With is mPERIODO, so .SecuenciaActual and .Clave here
                            ' are the period's members. The worker key is passed explicitly. The
                            ' call happens whenever DEDU is nonzero, even if the net is positive.
                            CONS_SG = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, TOTAL_PAGO, .Clave.Trim)


                            ' SGIRO holds the shortfall as a positive amount. A net of -120 gives
                            ' SGIRO 120, and a net of 0 or more gives 0. When DEDU is zero, SGIRO
                            ' is left untouched.
                            If TOTAL_PAGO < 0 Then
                                Dim TOTAL_SOBREGIRO As Double
                                TOTAL_SOBREGIRO = TOTAL_PAGO * -1
                                mCONCEPTOS.Item("SGIRO").Total = TOTAL_SOBREGIRO
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If

                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0

                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = TOTAL_PAGO
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = TOTAL_PAGO
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = TOTAL_PAGO
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only card and cheque payments get CHEQ1. For any other type, CHEQ1 keeps whatever value it
    ''' had before.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Instead of the full DEDU, only entries 51, 59, 65 and REDO are subtracted.
                    ' For example, PERC 1000 with those entries at 100, 50, 0 and 20 gives 830.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the routing functions, nothing is cleared here, so TOTA is only written for EFECTIVO.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTOTAL_EXENTO As Double = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or. The test therefore reads (type P and nonzero total)
                ' or key "49", and entry 49 counts whatever its type or total.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then
                    mTOTAL_EXENTO = mTOTAL_EXENTO + mCONCEPTO.Exento
                End If
            Next

            mCONCEPTOS.Item("EXEN").Total = mTOTAL_EXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the EXEN total by a percentage parameter, so c_EXEN_EXENTOS_NOMINA_ must run first.
    ''' For example, FactorSubcidio 30 and EXEN 1000 give EXDED 300 and EXNDE 700. When the factor
    ''' is 0, both outputs keep their previous values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim DEDUCIBLE As Double = gPARAMS02.FactorSubcidio / 100
                    Dim DEDUCIBLE_EXENTO As Double = (.Item("EXEN").Total * DEDUCIBLE)
                    Dim NO_DEDUCIBLE As Double = (.Item("EXEN").Total - DEDUCIBLE_EXENTO)

                    .Item("EXDED").Total = DEDUCIBLE_EXENTO
                    .Item("EXNDE").Total = NO_DEDUCIBLE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole calculation and only adds the error message with this function's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accumulates three totals in one pass over all concepts.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim CADENA_CONCEPTO As String
            With mCONCEPTOS
                ' The loop adds to these with +=, so they are cleared first. Without this, a
                ' second run would double them.
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0

                For Each mCONCEPTO In mCONCEPTOS
                    ' For key "05" this gives ",05,". It is wrapped in commas to match against the
                    ' comma-wrapped parameter lists below.
                    CADENA_CONCEPTO = "," & mCONCEPTO.Clave.Trim + ","
                    ' The key and the list are wrapped in commas, so it only matches a whole entry
                    ' of Conceptos2pSn. Only P concepts with Totaliza set and a nonzero total
                    ' count.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", CADENA_CONCEPTO) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                        ' The rate parameter multiplies the total directly, not divided by 100 as
                        ' FactorSubcidio is. For example, a rate of 0.03 on a total of 1000 adds
                        ' 30, and adds 1000 to B2%N.
                        .Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += mCONCEPTO.Total
                    End If
                    ' This test matches the whole key and does not depend on the concept type.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", CADENA_CONCEPTO) Then
                        .Item("BIETU").Total += mCONCEPTO.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's disability and absence days into DINCAP and DAUS.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' For card or cheque payment only CHEQ is cleared. For any other type, including
                ' an empty one, only TOTA is cleared.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when entry 01A has a capture. It derives the entries 01A, 61 and 50 in that order,
    ''' and each step uses the one before.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    ' The innermost With is mCONCEPTOS, so every .Item below reads the concept
                    ' collection.
                    With mCONCEPTOS

                        Dim DIAS_DEL_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim TOTAL_MONTO As Double = .Item("50").Total
                        Dim TOTAL_DEPOSITO As Double

                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                            ' Cap1 is converted by the exchange-rate parameter, and Cap3 is taken
                            ' as it is. In both cases half of the result is the deposit. For
                            ' example, Cap1 500 at a rate of 20 gives 01A 10000 and a deposit of
                            ' 5000. With only Cap2 set, 01A is not changed and the deposit stays
                            ' 0.
                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                TOTAL_DEPOSITO = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                TOTAL_DEPOSITO = .Item("01A").Total / 2
                            End If

                            ' The first nonzero capture of entry 61 is used as its total.
                            ' Otherwise 61 is the deposit minus 65A, for example 5000 - 800 =
                            ' 4200. That value is then stored as a captured Cap1 and an incidence
                            ' is inserted, so later runs take the Cap1 branch.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                .Item("61").Total = TOTAL_DEPOSITO - (.Item("65A").Total)
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave) 'PARA INSERTAR LA INCIDENCIA
                            End If


                            If .Item("50").Cap1 <> 0 Then
                                ' Cap1 holds the amount before CHEQ (the default below stores 61
                                ' there) and the total is Cap1 minus CHEQ, so a rerun subtracts
                                ' CHEQ once.
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave) 'PARA INSERTAR LA INCIDENCIA
                            ' Cap2 and Cap3 are taken without subtracting CHEQ, and no incidence
                            ' is inserted for them.
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' By default the amount of 61 is saved as Cap1 and CHEQ is
                                ' subtracted. For example, 4200 with CHEQ 1000 gives 3200. CHEQ
                                ' must already be final when this runs.
                                .Item("50").Cap1 = .Item("61").Total
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave) 'PARA INSERTAR LA INCIDENCIA

                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                For Each mCONCEPTO In mCONCEPTOS
                    If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills perception (type P, any case) concepts whose Total is still 0 and sets their exempt
    ''' and taxed parts. Concepts that already have a nonzero Total are skipped entirely, so their
    ''' Exento and Gravado are not touched.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A captured concept takes its first nonzero capture in order Cap1, Cap2,
                    ' Cap3. An uncaptured one keeps Total 0.
                    If mCONCEPTO.Capturado Then
                        If (mCONCEPTO.Cap1 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf (mCONCEPTO.Cap2 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf (mCONCEPTO.Cap3 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    ' Only class exactly "NORMAL" (no trimming) is fully taxed. Any other class
                    ' gets Gravado 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0) 'ACUMULA
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    '' Realiza las funciones del tab Reglamento de impuestos)
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds the taxed part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3, chosen by
        ' its Reglamento code 80, 86 or 79. Other codes add nothing. The targets are accumulated,
        ' so the caller must clear them before the loop.
        Try

            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        .Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case 86
                        .Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case 79
                        .Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills every deduction (type D, any case), whatever its current Total. A captured value
    ''' therefore overwrites a previous total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' A captured concept takes its first nonzero capture. An uncaptured one is
                    ' recalculated from the balances only when AplicaSaldos is set and the concept
                    ' keeps a balance. Otherwise its Total is left as it is.
                    If mCONCEPTO.Capturado Then
                        If (mCONCEPTO.Cap1 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf (mCONCEPTO.Cap2 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf (mCONCEPTO.Cap3 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If (mCONCEPTO.IsManejaSaldo) Then fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                    End If
                    ' Deductions are always cleared of exempt and taxed amounts, so they never
                    ' feed the tax bases.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that is not after today.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mDifDias As Integer
        Dim mAniv As Date
        Dim mFormatFechaMesDia As String
        ' The names are crossed: mDiaIngreso receives the month and mMesIngreso receives the day.
        ' The strings below are built as day/month/year.
        Dim mDiaIngreso As Integer = FechaIngreso.Month
        Dim mMesIngreso As Integer = FechaIngreso.Day
        'CAMBIO-------------------------------------------------
        'Saco el mes y el dia dependiendo de la fecha de ingreso
        'La pongo como string
        'Saco el dia y mes para el aniversario del año actual
        'Lo convierto a fecha
        'VERIFICO SI YA PASO ES FECHA,,SI YA PASO LA GUARDO SINO LE RESTO UN AÑO Y VALIDO QUE SEA UN AÑO BISIESTO
        '--------------------------------------------------------
        If mDiaIngreso = 2 And mMesIngreso = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                mFormatFechaMesDia = mMesIngreso - 1 & "/" & mDiaIngreso & "/" & Date.Now.Year.ToString
            Else
                mFormatFechaMesDia = mMesIngreso & "/" & mDiaIngreso & "/" & Date.Now.Year.ToString
            End If
        Else
            mFormatFechaMesDia = mMesIngreso & "/" & mDiaIngreso & "/" & Date.Now.Year.ToString
        End If
        ' Parsing uses the current culture, so the day/month/year string is only read correctly
        ' where dates are written day first.
        mAniv = Convert.ToDateTime(mFormatFechaMesDia)
        ' DateDiff counts day boundaries, so on the anniversary day itself the result is 0 and that
        ' day's anniversary is returned.
        mDifDias = DateDiff(DateInterval.Day, mAniv, Date.Now)
        '-------------------------------------------------
        If mDifDias >= 0 Then
            Return mAniv
        Else
            If mDiaIngreso = 2 And mMesIngreso = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    ' In VB, & binds looser than arithmetic, so Year - 1 and mMesIngreso - 1 are
                    ' computed before concatenation. For example, the day becomes 28, not "29-1".
                    mFormatFechaMesDia = mMesIngreso - 1 & "/" & mDiaIngreso & "/" & Date.Now.Year - 1
                Else
                    mFormatFechaMesDia = mMesIngreso & "/" & mDiaIngreso & "/" & Date.Now.Year - 1
                End If
            Else
                mFormatFechaMesDia = mMesIngreso & "/" & mDiaIngreso & "/" & Date.Now.Year - 1
            End If
            Return Convert.ToDateTime(mFormatFechaMesDia)
        End If

    End Function

End Class
