' Computes one payroll concept at a time for a single worker and period, writing every result into
' the shared concept collection instead of returning it. Each method sets a concept's Total,
' either from its capture fields Cap1 to Cap3 or from a formula over SueldoDiario, minimum-wage
' parameters and the day totals DVIG, DVAC and DPEND. It then splits Total into Exento and Gravado
' and adds the relevant part into shared accumulator concepts such as PGR1, PGR2, PGR3, EXEN and
' EX44. Because those accumulators are incremented with +=, each method must run once per
' calculation, and the day totals must already be filled before methods that read them. Any
' exception is shown in a message box and swallowed, so updates made before the failure stay in
' place.
Imports ESPIRIT
Imports System.Data.SqlClient
Imports System.Windows.Forms


Imports LORVAVEX
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_REEF
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills concept 21 and splits it against an exempt cap of 15 times GetSalarioMinimo_. When
    ''' Capturado is set and Cap1 and Cap2 are both nonzero, Total is Cap1 days times SueldoDiario
    ''' times Cap2 percent; for example Cap1=6, SueldoDiario=500 and Cap2=25 give 6*500*0.25=750.
    ''' When Capturado is not set, Total keeps whatever value it already holds.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                With (mTRABAJADOR)
                    With (mPERIODO)
                        With (mCONCEPTOSANUALES)
                            ' The cap is per call here and is reduced below by the annual
                            ' accumulated amount when annual data is supplied; for example a
                            ' minimum wage of 200 gives 3000.
                            Dim SALARIO_EXEN As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 15

                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 AndAlso mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Or mCONCEPTOS.Item("21").Cap3 = 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                                End If
                            End If


                            ' With annual data, the remaining exemption is the cap minus EX21's
                            ' accumulated annual amount, except in the first period of the year,
                            ' where the full cap is used; a result below zero is clamped to zero.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim EXEN_ANUAL As CLS_CONCEPTO
                                EXEN_ANUAL = mCONCEPTOSANUALES.Item("EX21")
                                Dim EXEN As Double
                                If mPERIODO.IsAnioInicio Then
                                    EXEN = SALARIO_EXEN
                                Else
                                    ' For example, a cap of 3000 with 2200 already accumulated
                                    ' leaves 800 exempt for this period.
                                    EXEN = SALARIO_EXEN - EXEN_ANUAL.AcumuladoAnual
                                End If
                                If EXEN < 0 Then
                                    EXEN = 0
                                End If
                                ' The comparison is strict, so when the remaining exemption equals
                                ' Total the else branch runs, with the same outcome: EX21 equals
                                ' Total and PGR1 receives zero.
                                If EXEN > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    ' For example, Total 1500 with EXEN 800 sets EX21 to 800, adds
                                    ' 700 to PGR1, and leaves Exento 800 and Gravado 700.
                                    mCONCEPTOS.Item("EX21").Total = EXEN
                                    With (mCONCEPTOS.Item("PGR1"))
                                        .Total += (mCONCEPTOS.Item("21").Total - EXEN)
                                    End With
                                    mCONCEPTOS.Item("21").Exento = EXEN
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                ' Without annual data, the full cap applies to this period alone;
                                ' only a positive Total above the cap sends its excess to PGR1.
                                If mCONCEPTOS.Item("21").Total > SALARIO_EXEN And mCONCEPTOS.Item("21").Total > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = SALARIO_EXEN
                                    With (mCONCEPTOS.Item("PGR1"))
                                        .Total += (mCONCEPTOS.Item("21").Total - SALARIO_EXEN)
                                    End With
                                    mCONCEPTOS.Item("21").Exento = SALARIO_EXEN
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    ' Covers totals at or below the cap, including zero, so the
                                    ' whole amount is exempt and Gravado is zero.
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If
                            ' EXEN gathers the exempt part in both paths, so running this method
                            ' twice in one calculation would count EX21 twice.
                            With (mCONCEPTOS.Item("EXEN"))
                                .Total += mCONCEPTOS.Item("EX21").Total
                            End With
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' Earlier assignments are not undone, so PGR1 may already be increased even though
            ' Exento or EXEN were never set.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Uses the same capture rule as concept 21, except that Cap3 is taken only when nonzero, so an
    ''' all-zero capture leaves Total unchanged. The whole Total is taxed: it is added to PGR1 and
    ''' Exento is zero.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                With (mTRABAJADOR)
                    With (mPERIODO)

                        If mCONCEPTOS.Item("21A").Capturado Then
                            If mCONCEPTOS.Item("21A").Cap1 <> 0 AndAlso mCONCEPTOS.Item("21A").Cap2 <> 0 Then
                                mCONCEPTOS.Item("21A").Total = mCONCEPTOS.Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21A").Cap2 / 100)
                            ElseIf mCONCEPTOS.Item("21A").Cap3 <> 0 Then
                                mCONCEPTOS.Item("21A").Total = mCONCEPTOS.Item("21A").Cap3
                            End If
                        End If

                        ' This runs whether or not the concept was captured, so a prior Total is
                        ' added to PGR1 as well.
                        With (mCONCEPTOS.Item("PGR1"))
                            .Total += (mCONCEPTOS.Item("21A").Total)
                        End With
                        mCONCEPTOS.Item("21A").Exento = 0
                        mCONCEPTOS.Item("21A").Gravado = mCONCEPTOS.Item("21A").Total - mCONCEPTOS.Item("21A").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as Total without checking Capturado; if all
    ''' three are zero, Total keeps its prior value. The full Total goes to PGR1 and becomes
    ''' Gravado.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                With (.Item("PGR1"))
                    .Total += mCONCEPTOS.Item("22").Total
                End With
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a fixed amount; otherwise Cap2 is a 30-day amount prorated over DVIG plus DVAC. For
    ''' example, Cap2=3000 with 14 and 1 days gives 3000/30*15=1500, so both day totals must be
    ''' computed first. Cap3 is not read.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = (.Item("23").Cap2 / 30) * (.Item("DVIG").Total + .Item("DVAC").Total)
                End If
                With (.Item("PGR1"))
                    .Total += mCONCEPTOS.Item("23").Total
                End With
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-nonzero capture rule as concept 22 and adds the full Total to PGR1
    ''' with no exempt part.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                With (.Item("PGR1"))
                    .Total += mCONCEPTOS.Item("24").Total
                End With
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-nonzero capture rule as concept 22, applied to 24A, and adds the full
    ''' Total to PGR1 with no exempt part.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If

                With (.Item("PGR1"))
                    .Total += mCONCEPTOS.Item("24A").Total
                End With
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-nonzero capture rule for concept 27; an all-zero capture leaves Total
    ''' unchanged, and the full Total goes to PGR1 as Gravado.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If

                With (.Item("PGR1"))
                    .Total += mCONCEPTOS.Item("27").Total
                End With
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, Total is the first nonzero Cap, or zero. The whole Total is then exempt and
    ''' Gravado is zero. The exempt amount is added to EX44, not to EXEN or PGR1. The annual,
    ''' balance and overtime collections are not read here.
    ''' </summary>
    Public Function p_28_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With (mCONCEPTOS.Item("28"))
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
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento

                With (mCONCEPTOS.Item("EX44"))
                    .Total += mCONCEPTOS.Item("28").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_InteresesFondoAhorro : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same first-nonzero capture rule for concept 29 and adds the full Total to PGR1
    ''' with no exempt part.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                With (.Item("PGR1"))
                    .Total += mCONCEPTOS.Item("29").Total
                End With
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace this rule. When captured, Cap1 is a day count
    ''' multiplied by SueldoDiario; otherwise Cap2 is taken as an amount, and zero is used when both
    ''' are zero. When not captured, Cap1 times SueldoDiario is still used.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * (mTRABAJADOR.SueldoDiario)
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                Dim salario_Exen As Double
                ' The cap here comes from the global SalarioMinimoZona times 30, not from
                ' GetSalarioMinimo_, and mANUALES must hold EX30 or the next line throws.
                salario_Exen = gPARAMS02.SalarioMinimoZona * 30
                ' The two Doubles are compared by their text form, so only an identical string
                ' makes the remaining exemption zero; otherwise the accumulated annual amount is
                ' subtracted.
                If CStr(salario_Exen) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    salario_Exen = 0
                Else
                    salario_Exen = salario_Exen - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' Zero or negative remaining becomes 0.01, so at least 0.01 is always exempt. For
                ' example, SalarioMinimoZona=200 gives 6000; with 6500 accumulated this becomes
                ' -500, then 0.01. A Total of 4000 then puts 3999.99 into PGR2.
                salario_Exen = IIf(salario_Exen <= 0, 0.01, salario_Exen)

                If .Item("30").Total > salario_Exen Then
                    .Item("EX30").Total = salario_Exen
                    With (.Item("PGR2"))
                        .Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                    End With
                    .Item("30").Exento = salario_Exen
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When Total fits under the remaining cap, all of it is exempt and PGR2
                    ' receives zero.
                    .Item("EX30").Total = .Item("30").Total
                    With (.Item("PGR2"))
                        .Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                    End With
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, Total is the first nonzero Cap, or zero; otherwise Total keeps its prior
    ''' value. The exempt cap is 15 times GetSalarioMinimo_ per call, with no annual accumulation
    ''' subtracted, and the excess goes to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mTRABAJADOR)
                With (mPERIODO)
                    With (mCONCEPTOS)
                        If .Item("31").Capturado Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If

                        Dim SALARIO_EXEN As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 15

                        ' For example, a minimum wage of 200 gives a cap of 3000; a Total of 5000
                        ' sets EX31 to 3000, adds 2000 to PGR3, and leaves Gravado 2000.
                        If .Item("31").Total > SALARIO_EXEN Then
                            .Item("EX31").Total = SALARIO_EXEN
                            With (.Item("PGR3"))
                                .Total += (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)
                            End With
                            .Item("31").Exento = SALARIO_EXEN
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            With (.Item("PGR3"))
                                .Total += (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)
                            End With
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-nonzero capture rule for concept 31A, without checking Capturado, and
    ''' adds the full Total to PGR1 with no exempt part.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                With (.Item("PGR1"))
                    .Total += mCONCEPTOS.Item("31A").Total
                End With
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-nonzero capture rule for concept 31B and adds the full Total to PGR1
    ''' with no exempt part.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If

                With (.Item("PGR1"))
                    .Total += mCONCEPTOS.Item("31B").Total
                End With
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, Total is Cap1, else Cap2, else zero; Cap3 is ignored. The full Total is added
    ''' to PGR2 rather than PGR1 and is entirely Gravado.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)

                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                With (.Item("PGR2"))
                    .Total += mCONCEPTOS.Item("32B").Total
                End With
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, Total is the first nonzero Cap, or zero. Otherwise it is SalarioMinimoDf
    ''' times 0.2 times the days in DVIG, DVAC and DPEND, halved. For example, 200*0.2*15=600,
    ''' halved to 300. The result is all Gravado, and no accumulator is updated here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sm As Double = gPARAMS02.SalarioMinimoDf
            With (mCONCEPTOS.Item("40"))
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
                    Dim TOTAL_DIAS_TRABAJADOS As Double = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)

                    Dim TOTALDIAS As Double = (sm) * 0.2 * (TOTAL_DIAS_TRABAJADOS)

                    ' Both branches halve the same value, so the first letter of TipoTrabajador
                    ' does not change Total; a TipoTrabajador of Nothing would throw at Trim and
                    ' reach the message box.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = TOTALDIAS / 2
                    Else
                        .Total = TOTALDIAS / 2
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same formula as concept 40, applied to concept 41: captured first-nonzero Cap, or
    ''' SalarioMinimoDf*0.2*days/2. Exento is zero, and no accumulator is touched.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sm As Double = gPARAMS02.SalarioMinimoDf
            With (mCONCEPTOS.Item("41"))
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

                    Dim TOTAL_DIAS_TRABAJADOS As Double = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)

                    Dim TOTALDIAS As Double = (sm) * 0.2 * (TOTAL_DIAS_TRABAJADOS)

                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = TOTALDIAS / 2
                    Else
                        .Total = TOTALDIAS / 2
                    End If

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total comes from the captured Cap1, or from SueldoDiario times days times a rate that
    ''' depends on TipoTrabajador, and is then limited to tope_FA. The final amount is stored as
    ''' both Total and EX42, is entirely exempt, and is added to EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With (mPERIODO)
                With (mTRABAJADOR)
                    With (mCONCEPTOS)
                        Dim SALARIO_MIN As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' For example, a minimum wage of 200 gives 200*30*10*0.13=7800, halved to
                        ' 3900.
                        Dim tope_FA As Double = SALARIO_MIN * 30 * 10 * 0.13
                        tope_FA /= 2

                        Dim total As Double
                        Dim dias_mes As Integer
                        dias_mes = mPERIODO.Dias

                        If mCONCEPTOS.Item("42").Capturado Then
                            ' A captured Cap1 of zero yields zero; Cap2 and Cap3 are not read.
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                total = mCONCEPTOS.Item("42").Cap1
                            Else
                                total = 0
                            End If
                        Else
                            Dim dias_trabajados As Double
                            ' The day counts are Doubles, and the sum is stored in a Double,
                            ' so fractional day totals are kept as they are.
                            dias_trabajados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total

                            Dim bono As Double
                            ' Only a trimmed TipoTrabajador starting with uppercase S takes
                            ' FondoAhorroSp; any other value, including an empty one, takes
                            ' FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                bono = gPARAMS02.FondoAhorroSp
                            Else
                                bono = gPARAMS02.FondoAhorroCp
                            End If
                            ' For example, SueldoDiario 500, 15 days and a rate of 0.13 give 975,
                            ' below a 3900 cap.
                            total = mTRABAJADOR.SueldoDiario * dias_trabajados * bono
                        End If


                        ' The cap also applies to captured amounts, so a Cap1 of 5000 is stored as
                        ' 3900 in the example above.
                        If total > tope_FA Then
                            total = tope_FA
                        End If

                        .Item("42").Total = total
                        .Item("EX42").Total = total
                        ' EXEN is incremented, so this method must run only once per calculation.
                        With (.Item("EXEN"))
                            .Total += mCONCEPTOS.Item("EX42").Total
                        End With
                        mCONCEPTOS.Item("42").Exento = total

                        ' Because Exento equals Total, Gravado is always zero for concept 42.
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total is the first nonzero Cap, or zero; otherwise Total is left as is.
    ''' Exento and Gravado are both set to zero whatever Total holds, and no accumulator is updated.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With (mCONCEPTOS.Item("42A"))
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
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try
    End Function



End Class
