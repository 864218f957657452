' Computes payroll earning concepts for one worker and period. Each method either takes a
' concept's captured inputs (Cap1 to Cap3) or derives an amount from the worker's daily salary,
' day-count concepts and the global parameters in gPARAMS02. It then writes Total, Exento and
' Gravado back into the shared mCONCEPTOS collection. Several methods also add to the running
' accumulators PGR1 or PGR2 with +=, so the sums depend on how many times each method runs. Day
' counts such as DNOM, DPEND, DVIG, DAUS and DIAST, and the annual accumulations in mANUALES, must
' hold their values before the methods that read them run. Every method catches all exceptions and
' shows them in a message box, so a failure returns normally and can leave the collection partly
' updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data
Imports System.Data.OleDb


Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total comes from Cap1 only when the concept is captured; otherwise Total keeps whatever
    ''' value it already held, since nothing here resets it. With Exento forced to 0, the whole
    ''' Total is Gravado.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_27B_AYUDA_GASOLINA_
        Try
            With mCONCEPTOS

                If (.Item("27B").Capturado) Then

                    .Item("27B").Total = .Item("27B").Cap1

                End If

                ' PGR1 is incremented, not assigned, so each run of this method adds Total to it
                ' again.
                .Item("PGR1").Total += .Item("27B").Total

                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With
        Catch ex As Exception
            ' The exception is shown rather than rethrown, so the caller goes on with whatever was
            ' already written, including any PGR1 increment.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike p_27B_AYUDA_GASOLINA_, Total is zeroed first, so an uncaptured concept contributes 0
    ''' to PGR1 instead of a value left from before.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_27D_AYUDA_TRANSPORTE_
        Try
            With mPERIODO
                With mCONCEPTOS

                    .Item("27D").Total = 0

                    If (.Item("27D").Capturado) Then

                        .Item("27D").Total = .Item("27D").Cap1


                    End If

                    .Item("PGR1").Total += .Item("27D").Total

                    .Item("27D").Exento = 0
                    .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_27D_AYUDA_TRANSPORTE_ for concept 27E: reset to 0, take Cap1 if captured, add
    ''' to PGR1, fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_27E_UTILES_ESCOLARES_
        Try
            With mPERIODO
                With mCONCEPTOS

                    .Item("27E").Total = 0

                    If (.Item("27E").Capturado) Then

                        .Item("27E").Total = .Item("27E").Cap1

                    End If

                    .Item("PGR1").Total += .Item("27E").Total

                    .Item("27E").Exento = 0
                    .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset, capture, add-to-PGR1 and fully-taxable flow, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_28_AYUDA_DEFUNCION_
        Try
            With mPERIODO
                With mCONCEPTOS

                    .Item("28").Total = 0

                    If (.Item("28").Capturado) Then

                        .Item("28").Total = .Item("28").Cap1

                    End If

                    .Item("PGR1").Total += .Item("28").Total

                    .Item("28").Exento = 0
                    .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset, capture, add-to-PGR1 and fully-taxable flow, applied to concept 29.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_29_BONO_
        Try
            With mPERIODO
                With mCONCEPTOS

                    .Item("29").Total = 0

                    If (.Item("29").Capturado) Then

                        .Item("29").Total = .Item("29").Cap1

                    End If

                    .Item("PGR1").Total += .Item("29").Total

                    .Item("29").Exento = 0
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset, capture, add-to-PGR1 and fully-taxable flow, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_29B_BONO_PRODUCTIVIDAD_
        Try
            With mPERIODO
                With mCONCEPTOS

                    .Item("29B").Total = 0

                    If (.Item("29B").Capturado) Then

                        .Item("29B").Total = .Item("29B").Cap1

                    End If

                    .Item("PGR1").Total += .Item("29B").Total

                    .Item("29B").Exento = 0
                    .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capturado is not tested here; the first nonzero of Cap1, Cap2 and Cap3 wins. For example,
    ''' Cap1 0, Cap2 250 and Cap3 90 give 250. When all three are 0, Total is not touched. It works
    ''' on the same concept 29 item as p_29_BONO_ and also adds that Total to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_29_OTRAS_PERCEPCIONES_
        Try
            With mCONCEPTOS

                If (.Item("29").Cap1 <> 0) Then

                    .Item("29").Total = .Item("29").Cap1

                ElseIf (.Item("29").Cap2 <> 0) Then

                    .Item("29").Total = .Item("29").Cap2


                ElseIf (.Item("29").Cap3 <> 0) Then

                    .Item("29").Total = .Item("29").Cap3


                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, a nonzero Cap1 is a day count multiplied by SueldoDiario; otherwise Cap2 is
    ''' taken as an amount, and with neither the Total is 0. When not captured, Cap1 is still read
    ''' as days. Only the taxable part is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_30_AGUINALDO_

        Try

            If (mCONCEPTOS.Item("30").Capturado) Then

                If (mCONCEPTOS.Item("30").Cap1 <> 0) Then

                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario


                ElseIf (mCONCEPTOS.Item("30").Cap2 <> 0) Then

                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2


                Else

                    mCONCEPTOS.Item("30").Total = 0


                End If

            Else

                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario


            End If


            ' The exempt cap is 30 days of either the UMA or the minimum wage, chosen per concept
            ' by Exento_UMA. IIf evaluates both arguments before choosing.
            Dim EXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA,
                                       gPARAMS02.UMA_Diario * 30,
                                       gPARAMS02.SalarioMinimoDf * 30)


            ' Comparing string forms sends values that print the same to exactly 0, so
            ' floating-point residue cannot leave a tiny cap. Otherwise the cap is reduced by the
            ' amount already exempted this year in EX30.
            If CStr(EXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                EXENTO = 0
            Else
                EXENTO -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' Once the year's exemption is used up or exceeded, the cap clamps to 0 and nothing
            ' more is exempt.
            EXENTO = IIf(EXENTO <= 0, 0, EXENTO)

            With mCONCEPTOS

                ' Example: UMA_Diario 100 gives a cap of 3000, or 2000 after 1000 accumulated. A
                ' Total of 5000 puts 2000 in EX30 and Exento, 3000 in Gravado, and adds 3000 to
                ' PGR2. A Total of 1500 is wholly exempt and adds 0.
                If (.Item("30").Total > EXENTO) Then

                    .Item("EX30").Total = EXENTO : .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = EXENTO : .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else

                    .Item("EX30").Total = .Item("30").Total : .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total : .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable variant. When captured, Cap1 is an amount rather than days; otherwise a
    ''' proportional bonus is computed from the integration table. EX30.Total receives the exempt
    ''' part, but unlike p_30_AGUINALDO_ nothing is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_30_AGUINALDONOM_
        Dim PROPORCION As Double = 0
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim iANTIGUEDAD, MES_FIN, DIAS_MES As Integer
                Dim FACTOR As DataRow()
                Dim DIAS_AGUINALDO As Integer

                Dim EXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA,
                                            gPARAMS02.UMA_Diario,
                                            gPARAMS02.SalarioMinimoDf)
                ' As in p_30_AGUINALDO_, this cap is 30 days reduced by EX30's annual accumulation
                ' and never goes negative.
                Dim EXENTO_ANUAL As Double = EXENTO * 30 - mANUALES.Item("EX30").AcumuladoAnual
                EXENTO_ANUAL = IIf(EXENTO_ANUAL <= 0, 0, EXENTO_ANUAL)
                'DE108988
                DIAS_MES = Date.DaysInMonth(vPERIODO.FechaInicial.Year, vPERIODO.FechaInicial.Month)

                If (.Item("30").Capturado) Then

                    ' Cap1 is used directly as the bonus amount. In the split below, a Total equal
                    ' to EXENTO_ANUAL falls into the Else branch and gets the same result, all
                    ' exempt with Gravado 0.
                    .Item("30").Total = .Item("30").Cap1
                    'DE108868
                    If (EXENTO_ANUAL > .Item("30").Total) Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = EXENTO_ANUAL
                        .Item("30").Gravado = .Item("30").Total - EXENTO_ANUAL
                    End If


                    'DE108868
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    ' MES_FIN adds one extra day to the day base only when all five conditions
                    ' hold: a 31-day month, a period category starting with Q, the month-end
                    ' period, a worker type starting with C, and PagoConfianza on. VB's And
                    ' evaluates every operand, so each property is read even when an earlier test
                    ' fails.
                    MES_FIN = 0
                    If DIAS_MES = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        MES_FIN = 1
                    End If

                    ' Completed years at FechaFinal are counted, so a December hire with a period
                    ' ending the next January gets 0 + 1 = 1. The +1 puts the first year at
                    ' antiguedad 1.
                    iANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Finds the row for this worker type and antiquity. Single quotes in the type
                    ' are doubled so the DataTable filter string stays well formed. Both values
                    ' are compared as quoted text.
                    FACTOR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & iANTIGUEDAD & "'")
                    If FACTOR.Length > 0 Then
                        ' Only the first matching row is used. The / operator yields a Double, so
                        ' 15 days gives about 0.0411 rather than 0.
                        DIAS_AGUINALDO = FACTOR(0).Item("dias_aguinaldo")
                        PROPORCION = (DIAS_AGUINALDO / 365)
                    End If
                    ' The computed proportion overwrites Cap1, so the captured-input field now
                    ' holds the factor actually used.
                    .Item("30").Cap1 = PROPORCION
                    ' Example: 15 aguinaldo days, DNOM 15, DPEND 0, MES_FIN 1 and SueldoDiario 500
                    ' give 15/365 × 16 × 500 ≈ 328.77. With no table row, PROPORCION stays 0 and
                    ' so does the Total.
                    .Item("30").Total = PROPORCION * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + MES_FIN) * mTRABAJADOR.SueldoDiario

                    'DE108868
                    If EXENTO_ANUAL > .Item("30").Total Then
                        ' Same exempt split as the captured branch, so EX30.Total always ends
                        ' equal to Exento on both paths.
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = EXENTO_ANUAL
                        .Item("30").Gravado = .Item("30").Total - EXENTO_ANUAL
                    End If


                    'DE108868
                    .Item("EX30").Total = .Item("30").Exento
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first nonzero of Cap1, Cap2 and Cap3 becomes Total, or 0 if none; when
    ''' not captured, Total keeps its prior value. The exempt cap is a flat 15 days of UMA or
    ''' minimum wage, with no reduction for amounts already exempted in the year, unlike concept 30.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_31_PTU_PAGO_
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim EXENTO, EXENTONOM, PGR2 As Double

            With vCONCEPTOS

                If (.Item("31").Capturado) Then

                    If (.Item("31").Cap1 <> 0) Then

                        .Item("31").Total = .Item("31").Cap1

                    ElseIf (.Item("31").Cap2 <> 0) Then

                        .Item("31").Total = .Item("31").Cap2

                    ElseIf (.Item("31").Cap3 <> 0) Then

                        .Item("31").Total = .Item("31").Cap3


                    Else

                        .Item("31").Total = 0


                    End If

                End If

                EXENTONOM = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Example: UMA_Diario 100 gives a cap of 1500. A Total of 4000 puts 1500 in EX31
                ' and Exento, 2500 in Gravado, and adds 2500 to PGR2. A Total at or under 1500 is
                ' fully exempt and adds 0.
                If (.Item("31").Total > EXENTONOM) Then

                    .Item("EX31").Total = EXENTONOM : .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = EXENTONOM : .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                Else

                    .Item("EX31").Total = .Item("31").Total : .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total : .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_27B_AYUDA_GASOLINA_: Cap1 when captured, no reset otherwise, full amount
    ''' to PGR1, fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_31A_GRATIFICACION_ESPECIAL_
        Try
            With mCONCEPTOS

                If (.Item("31A").Capturado) Then

                    .Item("31A").Total = .Item("31A").Cap1


                End If

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total is Cap1 if nonzero, else Cap2, else 0. The whole Total, with nothing
    ''' exempt, goes to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_32B_GRATIF_RETIRO_
        Try
            With mCONCEPTOS

                If (mCONCEPTOS.Item("32B").Capturado) Then
                    If (mCONCEPTOS.Item("32B").Cap1 <> 0) Then

                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf (mCONCEPTOS.Item("32B").Cap2 <> 0) Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If


                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured values are taken as entered (first nonzero Cap) and are not limited; only the
    ''' computed path is capped at LIMITE. This method adds nothing to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_40_PremioPuntualidad

        Try
            With mTRABAJADOR
                ' uma and salMin resolve to the same value, and AplicaUma must be exactly "SI" to
                ' select the UMA. LIMITE is that daily figure times the payroll days DNOM, e.g.
                ' 100 × 15 = 1500.
                Dim uma As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim salMin As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DNOM As Double = mCONCEPTOS.Item("DNOM").Total
                Dim LIMITE As Double = (uma * DNOM)


                With mCONCEPTOS.Item("40")

                    '****** Se calcula si tiene capturado el premio por puntualidad

                    If (.Capturado) Then

                        If (.Cap1 <> 0) Then

                            .Total = .Cap1

                        ElseIf (.Cap2 <> 0) Then

                            .Total = .Cap2

                        ElseIf (.Cap3 <> 0) Then

                            .Total = .Cap3

                        Else

                            .Total = 0

                        End If

                    Else
                        ' For category C, a positive Cp is a per-day factor times the base and the
                        ' days worked (DVIG minus DAUS); otherwise a positive Cc is a flat amount.
                        ' If neither parameter is positive, Total keeps its earlier value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = uma * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            ' For other categories, a positive Sp works like Cp. Otherwise Sc is a
                            ' 15-day amount prorated by days worked, e.g. Sc 300 with DVIG 15 and
                            ' DAUS 1 gives 300 / 15 × 14 = 280.
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = uma * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If


                        ' A total equal to LIMITE is left as is; anything larger is cut down to
                        ' it.
                        If .Total >= LIMITE Then .Total = LIMITE
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is Cap1. Otherwise fixed amounts are set by company, position prefix
    ''' and branch, and if no rule matches Total keeps its earlier value. Unlike
    ''' p_40_PremioPuntualidad, the result is added to PGR1 whether captured or computed.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_40B_PREMIO_PUNTUALIDAD_A_
        Try
            Dim Dias_aus As Double

            With mTRABAJADOR
                With mCONCEPTOS

                    '****** Se calcula si tiene capturado el premio por puntualidad

                    If (.Item("40B").Capturado) Then

                        .Item("40B").Total = .Item("40B").Cap1

                    Else

                        ' Absence days net of DIAST, floored at 0. Any remaining absence cancels
                        ' the company 001 amounts below.
                        Dias_aus = .Item("DAUS").Total - .Item("DIAST").Total
                        Dias_aus = IIf(Dias_aus < 0, 0, Dias_aus)

                        ' Mid with start 1 takes the leading characters of the trimmed position
                        ' key. The company 001 prefixes 188, 187 and 32 cannot overlap, so at most
                        ' one of these amounts applies.
                        If (mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188") Then
                            .Item("40B").Total = 300
                        End If

                        If (mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                            .Item("40B").Total = 200
                        End If

                        If (mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32") Then
                            .Item("40B").Total = 200
                        End If

                        ' This runs after the amounts are set so that a positive net absence
                        ' zeroes them. For example, position 1880 with DAUS 2 and DIAST 1 gets 0
                        ' instead of 300.
                        If (mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187")) Then
                            If Dias_aus > 0 Then .Item("40B").Total = 0
                        End If

                        ' The company 005, branch 012 amount is set after the absence check, so
                        ' absences do not zero it.
                        If (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188") Then
                            .Item("40B").Total = 100
                        End If

                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total

                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same structure as p_40_PremioPuntualidad for concept 41, with one difference. Outside
    ''' category C, the prorated Sc amount is tried before the per-day Sp factor, so Sc wins when
    ''' both are positive. Nothing is added to PGR1.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41_PremioAsistencia

        Try
            With mTRABAJADOR
                Dim uma As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SalMin As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DNOM As Double = mCONCEPTOS.Item("DNOM").Total
                Dim LIMITE As Double = (uma * DNOM)

                With mCONCEPTOS.Item("41")

                    '****** Se calcula si tiene capturado el premio por asistencia

                    If (.Capturado) Then

                        If (.Cap1 <> 0) Then

                            .Total = .Cap1

                        ElseIf (.Cap2 <> 0) Then

                            .Total = .Cap2

                        ElseIf (.Cap3 <> 0) Then

                            .Total = .Cap3

                        Else

                            .Total = 0

                        End If

                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = uma * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf (gPARAMS02.PremioAsistenciaSp > 0) Then
                                .Total = uma * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' Only computed totals reach this cap. For example, base 100, Sc 0, Sp 10
                        ' and 15 days worked give 15000, which is cut to 1500 when DNOM is 15.
                        If .Total >= LIMITE Then .Total = LIMITE

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function

End Class
