' Computes per-worker amounts for a set of concepts held in a shared concept collection, with each
' method tied to one concept code. Every method fills that concept's Total either from captured
' values (Capturado, Cap1 to Cap3) or from a formula. The formulas use day-count concepts, global
' parameters in gPARAMS02 and the dbTIPOSINTEGRACION table. The method then splits Total into
' Exento and Gravado, and most methods also add an amount to the PGR1 or PGR2 accumulator. Results
' are written in place and nothing is returned, so day counts such as DNOM, DPEND, DVIG, DAUS and
' DIAST must already hold this period's values when these run. Any exception is shown in a message
' box and swallowed, and whatever was written before it stays in the collection.
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_IXNOMEX_CV
    Implements I_FORMULARIO

#Region "DORROBEX"

    ''' <summary>
    ''' Concept 27B takes Cap1 as its Total when captured. Total is not cleared first, unlike the
    ''' handlers below, so an uncaptured concept keeps whatever Total it already held and adds it to
    ''' PGR1 again. The whole amount is taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try

            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' PGR1 is a running sum across concepts. It is only ever increased here, so
                ' calling this method twice in one pass counts the amount twice.
                .Item("PGR1").Total += .Item("27B").Total

                ' There is no exempt part, so Gravado ends equal to Total.
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total() - .Item("27B").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 27D is cleared to 0 and then set from Cap1 only when captured. With no capture it
    ''' contributes 0 to PGR1. The whole amount is taxable.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO

                'Inicializa
                .Item("27D").Total = 0

                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total


                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total() - .Item("27D").Exento
            End With


        Catch ex As Exception

            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Follows the same pattern as 27D for concept 27E: reset, take the captured Cap1, add it in
    ''' full to PGR1, and tax it fully.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try

            With mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO

                'Inicializa
                .Item("27E").Total = 0

                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total

                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total() - .Item("27E").Exento
            End With


        Catch ex As Exception

            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Follows the same reset, captured Cap1 and fully taxable pattern for concept 28, adding the
    ''' amount to PGR1.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try

            With mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO

                'Inicializa
                .Item("28").Total = 0

                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1

                End If
                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total() - .Item("28").Exento
            End With


        Catch ex As Exception

            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 29 from the captured Cap1 only. p_29_OTRAS_PERCEPCIONES_ also writes this
    ''' concept and adds its Total to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try

            With mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO

                'Inicializa
                .Item("29").Total = 0

                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1

                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total() - .Item("29").Exento
            End With


        Catch ex As Exception

            MessageBox.Show("p_29_BONO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Follows the same reset, captured Cap1 and fully taxable pattern for concept 29B, adding the
    ''' amount to PGR1.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try

            With mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO

                'Inicializa
                .Item("29B").Total = 0

                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1

                End If
                .Item("PGR1").Total += .Item("29B").Total

                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total() - .Item("29B").Exento
            End With


        Catch ex As Exception

            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Works on concept 29 without checking Capturado, and the first non-zero of Cap1, Cap2 and
    ''' Cap3 wins. For example, Cap1 0, Cap2 250 and Cap3 400 give 250. If all three are 0, Total is
    ''' not reset, and its previous value is what reaches PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS

                'Inicializa
                If (.Item("29").Cap1 <> 0) Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf (.Item("29").Cap2 <> 0) Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf (.Item("29").Cap3 <> 0) Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total() - .Item("29").Exento
            End With


        Catch ex As Exception

            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes concept 30 from days times SueldoDiario or from a fixed captured amount. It then
    ''' exempts only what remains of a yearly exempt ceiling after the exempt amount already
    ''' accumulated in EX30 of mANUALES. The exempt part goes to EX30 and Exento, and the taxable
    ''' excess goes to Gravado and is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            ' When captured with a non-zero Cap1, Cap1 is a day count multiplied by SueldoDiario,
            ' for example 15 × 400 = 6000. Otherwise Cap2 is taken as a fixed amount, and with
            ' neither set the Total is 0.
            If (mCONCEPTOS.Item("30").Capturado) Then
                If (mCONCEPTOS.Item("30").Cap1 <> 0) Then
                    mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf (mCONCEPTOS.Item("30").Cap2 <> 0) Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    'Captura legal
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' The uncaptured path uses the same Cap1 × SueldoDiario product, so Total is 0
                ' whenever Cap1 is 0.
                mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
            End If

            ' The yearly ceiling is 30 times UMA_Diario or SalarioMinimoDf, chosen by the
            ' concept's Exento_UMA flag. IIf evaluates both products before choosing one.
            Dim sEXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' Subtracts the exempt amount already used this year. Values with equal text forms
            ' give 0 directly, and a negative remainder is clamped to 0 just below. For example, a
            ' ceiling of 3000 with 1000 used leaves 2000.
            If CStr(sEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                sEXENTO = 0
            Else
                sEXENTO = sEXENTO - mANUALES.Item("EX30").AcumuladoAnual
            End If

            sEXENTO = IIf(sEXENTO <= 0, 0, sEXENTO)

            ' When Total exceeds the remaining exemption, the exempt part is capped and the excess
            ' is taxable and added to PGR2. For example, Total 2500 with 2000 left gives EX30 and
            ' Exento 2000, Gravado 500, and PGR2 increased by 500.
            If mCONCEPTOS.Item("30").Total > sEXENTO Then
                mCONCEPTOS.Item("EX30").Total = sEXENTO
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = sEXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The whole Total fits within the remaining exemption, so EX30 mirrors Total and
                ' the amount added to PGR2 is 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception

            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes concept 30 either from a captured amount or by prorating the aguinaldo days from
    ''' dbTIPOSINTEGRACION over days worked. The exemption is 30 daily UMA_Diario or SalarioMinimoDf
    ''' values, mANUALES is not consulted, and nothing is added to PGR2. EX30 receives the exempt
    ''' part in both paths.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object


        Try

            With mCONCEPTOS

                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim PER As CLS_PERIODO = mPERIODO

                'Exentos 30 Dias Smg
                Dim dblDiarios As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The ceiling is worked out again on every call, for example a daily value of 100
                ' gives 3000. No earlier annual use is subtracted from it.
                Dim dblSEX As Double = dblDiarios * 30

                'Diferenciar si el Mes es de 31 para añadir un dia a la integracion
                Dim DiasMES As Integer = DateTime.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))

                ' In the captured path, Cap1 is the amount itself, not a day count, and it is
                ' split at the ceiling.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1

                    ' Only a Total strictly below the ceiling is fully exempt. A Total exactly at
                    ' the ceiling takes the other branch, which still gives Gravado 0.
                    If dblSEX > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = dblSEX
                        .Item("30").Gravado = .Item("30").Total - dblSEX
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                Else

                    ' sMesFin adds one day to the base only when all five conditions hold: the
                    ' period's start date falls in a 31-day month, the category starts with "Q",
                    ' the period is flagged IsMesFin, the worker type starts with "C", and
                    ' PagoConfianza is set. And, not AndAlso, evaluates every operand.
                    Dim sMesFin As Integer = 0
                    If DiasMES = 31 _
                        And (Mid(PER.Categoria, 1, 1) = "Q") And PER.IsMesFin _
                        And (Mid(TRA.TipoTrabajador.Trim, 1, 1) = "C") _
                        And gPARAMS02.PagoConfianza _
                        Then

                        sMesFin = 1 'Pago completo del mes para trabajadores de confianza
                    End If

                    'Años comleto laborados
                    Dim Antig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    'Dias de Aguinaldo por ley
                    Dim ROWS As Data.DataRow()
                    Dim sDias As Integer
                    Dim sPorcentaje As Double

                    ' Antig is the completed years of service plus 1. So a hire in December and a
                    ' period ending the next January give 1. Quotes in the worker type are doubled
                    ' for the Select filter. If no row matches, sDias and sPorcentaje stay 0 and
                    ' the bonus is 0.
                    ROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" + CStr(Antig) + "'")
                    ' Only the first matching row is used. The factor is that row's aguinaldo days
                    ' over 365, for example 15 / 365 ≈ 0.0411.
                    If ROWS.Length > 0 Then
                        sDias = CInt(ROWS(0).Item("dias_aguinaldo"))
                        sPorcentaje = (sDias / 365)
                    End If


                    ' Cap1 is overwritten with the factor, so after an uncaptured run it holds the
                    ' factor and not a captured value.
                    .Item("30").Cap1 = sPorcentaje
                    ' Total is the factor × (DNOM + DPEND + sMesFin) × SueldoDiario. For example,
                    ' 0.0411 × (15 + 0 + 1) × 500 ≈ 328.77, which is below a 3000 ceiling and
                    ' therefore fully exempt.
                    .Item("30").Total = ((sPorcentaje * (.Item("DNOM").Total + .Item("DPEND").Total + sMesFin)) * TRA.SueldoDiario)

                    If dblSEX > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = dblSEX
                        .Item("30").Gravado = .Item("30").Total - dblSEX
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With


        Catch ex As Exception

            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes concept 31 with an exempt ceiling of 15 daily UMA_Diario or SalarioMinimoDf values
    ''' and no annual accumulation. When not captured, Total is not reset, and the value it already
    ''' holds is what gets split.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim sEXENTO As Double

        Try

            With mCONCEPTOS
                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim PER As CLS_PERIODO = mPERIODO


                ' Takes the first non-zero capture in Cap1, Cap2, Cap3 order, and 0 when all three
                ' are 0.
                If .Item("31").Capturado Then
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
                ' For example, a daily value of 100 gives a ceiling of 1500. A Total of 2000 then
                ' gives EX31 and Exento 1500, Gravado 500, and PGR2 increased by 500. A Total of
                ' 1000 is fully exempt and adds 0 to PGR2.
                sEXENTO = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("31").Total > sEXENTO Then
                    .Item("EX31").Total = sEXENTO
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = sEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With


        Catch ex As Exception

            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 31A takes the captured Cap1. Otherwise it keeps its previous Total, and either way
    ''' the whole amount is taxable and added to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'Grati especial
        Try

            With mCONCEPTOS

                If .Item("31A").Capturado Then
                    'LEGAL
                    .Item("31A").Total = .Item("31A").Cap1

                End If

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total() - .Item("31A").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 32B takes the first non-zero of Cap1 and Cap2 when captured. The whole Total, not
    ''' just a taxable excess, is added to PGR2, and nothing is exempt.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'Grati retiro
        Try

            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado Then
                    If (mCONCEPTOS.Item("32B").Cap1 <> 0) Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf (mCONCEPTOS.Item("32B").Cap2 <> 0) Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        'Captura legal
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes concept 40 from captures, or from parameters that depend on CategoriaFactor and
    ''' attended days. Only computed amounts are capped, at the daily base times DNOM. The amount is
    ''' fully taxable and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CNC As CLS_CONCEPTO
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                ' The daily base is UMA_Diario only when AplicaUma is exactly the text "SI", and
                ' SalarioMinimoDf otherwise.
                Dim dbUMAcnc As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim dbUMAEXC As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Dnominal = .Item("DNOM").Total
                ' This is the cap for computed amounts, for example 100 × 15 DNOM days = 1500.
                Dim sSMDnom = dbUMAcnc * Dnominal

                CNC = .Item("40")

                ' Takes the first non-zero of Cap1, Cap2 and Cap3. Captured amounts bypass the
                ' cap.
                If CNC.Capturado Then

                    If CNC.Cap1 <> 0 Then
                        CNC.Total = CNC.Cap1

                    ElseIf CNC.Cap2 <> 0 Then
                        CNC.Total = CNC.Cap2

                    ElseIf CNC.Cap3 <> 0 Then
                        CNC.Total = CNC.Cap3
                    Else
                        CNC.Total = 0
                    End If

                Else


                    ' A CategoriaFactor of "C" prefers Cp, a multiple of the daily base per
                    ' attended day (DVIG − DAUS), over the fixed Cc. Other workers prefer the
                    ' per-day multiple Sp over Sc. If no parameter is positive, Total is left as
                    ' it was.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        'Confianza c/u
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            CNC.Total = (dbUMAcnc * gPARAMS02.PremioPuntualidadCp * (.Item("DVIG").Total - .Item("DAUS").Total))
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            'confanza monto
                            CNC.Total = gPARAMS02.PremioPuntualidadCc
                        End If

                    Else
                        'Sindica c/u
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            ' For example, Sp 0.1 with a base of 100 and 15 − 2 = 13 attended days
                            ' gives 130.
                            CNC.Total = dbUMAcnc * gPARAMS02.PremioPuntualidadSp * (.Item("DVIG").Total - .Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            'sindical monto
                            CNC.Total = (gPARAMS02.PremioPuntualidadSc / 15) * (.Item("DVIG").Total - .Item("DAUS").Total)
                        End If
                    End If

                    ' The cap uses >=, so 130 or 260 stay below a cap of 1500 and are kept as they
                    ' are.
                    If CNC.Total >= (sSMDnom) Then
                        CNC.Total = sSMDnom
                    End If
                End If

                ' There is no exempt part, so Gravado equals Total.
                CNC.Exento = 0
                CNC.Gravado = CNC.Total - CNC.Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 40B uses fixed amounts chosen by company, branch and job-key prefix, or a captured
    ''' Cap1. The result is added in full to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1

                Else

                    ' The difference between DAUS and DIAST is clamped at 0. For example, DAUS 3
                    ' and DIAST 1 give 2, while DAUS 1 and DIAST 3 give 0.
                    Dim DiasRETARDOS As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    DiasRETARDOS = IIf(DiasRETARDOS < 0, 0, DiasRETARDOS)


                    ' These checks run in sequence and later matches would overwrite earlier ones.
                    ' If none matches, Total is not reset and keeps its previous value.
                    If TRA.ClaveCompania.Trim = "001" And Mid(TRA.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If

                    If TRA.ClaveCompania.Trim = "001" And Mid(TRA.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    If TRA.ClaveCompania.Trim = "001" And Mid(TRA.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' For company "001" with any of these three prefixes, any positive difference
                    ' zeroes the amount. For example, key "1881" with 2 days gives 0 instead of
                    ' 300.
                    If TRA.ClaveCompania.Trim = "001" And (Mid(TRA.ClavePuesto.Trim, 1, 3) = "188" Or Mid(TRA.ClavePuesto.Trim, 1, 2) = "32" Or Mid(TRA.ClavePuesto.Trim, 1, 3) = "187") Then
                        If DiasRETARDOS > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If


                    ' This check runs after the zeroing step, so company "005", branch "012" and
                    ' prefix "188" receive 100 whatever the difference is.
                    If TRA.ClaveCompania.Trim = "005" And TRA.ClaveSucursal.Trim = "012" And Mid(TRA.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If
                End If

                ' This concept is added to PGR1, unlike concepts 40 and 41.
                .Item("PGR1").Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total() - .Item("40B").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes concept 41 with the same structure and cap as p_40_PremioPuntualidad, but using the
    ''' PremioAsistencia parameters. The amount is fully taxable and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CNC As CLS_CONCEPTO

            With mCONCEPTOS
                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim dbUMAcnc As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim dbUMAEXC As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Dnominal = .Item("DNOM").Total
                Dim sSMDnom = dbUMAcnc * Dnominal

                CNC = .Item("41")
                If CNC.Capturado Then
                    'Checa si tiene alguna captura
                    If CNC.Cap1 <> 0 Then
                        CNC.Total = CNC.Cap1

                    ElseIf CNC.Cap2 <> 0 Then
                        CNC.Total = CNC.Cap2

                    ElseIf CNC.Cap3 <> 0 Then
                        CNC.Total = CNC.Cap3
                    Else
                        CNC.Total = 0
                    End If

                Else

                    ' For workers not in category "C", the fixed Sc amount, spread over 15 days,
                    ' is checked before the per-day multiple Sp, which is the reverse of the order
                    ' in concept 40. For example, Sc 300 with 13 attended days gives 260 even when
                    ' Sp is also set.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        'Trab de confianza c/mp
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            CNC.Total = (dbUMAcnc * gPARAMS02.PremioAsistenciaCp * (.Item("DVIG").Total - .Item("DAUS").Total))
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            'confanza monto
                            CNC.Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        'Trab sindicalizado
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            'Sindicaldo monto
                            CNC.Total = (gPARAMS02.PremioAsistenciaSc / 15D) * (.Item("DVIG").Total - .Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            'Sindicaldo multiplo umas
                            CNC.Total = dbUMAcnc * gPARAMS02.PremioAsistenciaSp * (.Item("DVIG").Total - .Item("DAUS").Total)
                        End If
                    End If

                    ' Computed amounts at or above daily base × DNOM are set to that cap, for
                    ' example 1500 for a base of 100 and 15 days.
                    If CNC.Total >= (sSMDnom) Then
                        CNC.Total = sSMDnom
                    End If
                End If

                ' There is no exempt part, so Gravado equals Total.
                CNC.Exento = 0
                CNC.Gravado = CNC.Total() - CNC.Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)

        End Try

    End Function

#End Region

End Class
