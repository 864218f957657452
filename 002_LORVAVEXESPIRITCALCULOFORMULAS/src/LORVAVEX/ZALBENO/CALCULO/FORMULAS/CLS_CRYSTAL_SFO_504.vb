' Computes payroll perception concepts for one worker and one period. Each method reads captured
' inputs (Capturado, Cap1, Cap2, Cap3) from the concept collection by code, and writes Total,
' Exento and Gravado back into the same collection. Several methods also add into shared running
' totals such as "PGR1", "EXEN" and "EX10", so calling one twice on the same collection counts it
' twice. Exempt caps are multiples of a daily reference taken from gPARAMS02, either UMA_Diario or
' SalarioMinimoDf depending on a flag per concept. Any exception is shown in a MessageBox and the
' function returns Nothing.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.BaseDeDatos
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_SFO_504 : Implements I_FORMULARIO

    ''' <summary>
    ''' Splits double pay for worked rest days into a five-slot array: 0 is the total, 1 the exempt
    ''' part, 2 the taxable part and 3 the running exempt including AcumEx, while slot 4 is never
    ''' set. When Dias is zero or negative, every slot stays 0. For example, with SueldoDiario 300,
    ''' reference 200, Dias 2 and nExentos 1, the cap is 200*5*1 = 1000 and the total is 300*2*2 =
    ''' 1200. Half of the total, 600, fits under the cap, so 600 is exempt and 600 taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal Dias As Double,
                                  ByVal MontoAnterior As Double,
                                  ByVal nExentos As Double,
                                  ByVal AcumEx As Double,
                                  ByVal ExentoUMA As Boolean) As Double()
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim dblMontoMinimoExento As Double
        Dim dblMontoExento As Double
        Dim dblResul(4) As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            If Dias > 0 Then
                ' The cap per exempt unit is five daily references, and ExentoUMA chooses which
                ' reference is used.
                dblMontoMinimoExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dblMontoExento = dblMontoMinimoExento * 5 * nExentos

                dblResul(0) = TRABAJADOR.SueldoDiario * 2 * Dias

                ' This test always compares against SalarioMinimoDf, even when ExentoUMA chose UMA
                ' for the cap. A worker at or below it gets the whole total exempt and slot 2
                ' stays 0.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    dblResul(1) = dblResul(0)
                    dblResul(3) = dblResul(0)
                Else
                    ' Above minimum wage, only half of the total can be exempt, and no more than
                    ' the cap.
                    If (dblResul(0) / 2) <= dblMontoExento Then
                        dblResul(1) = dblResul(0) / 2
                        dblResul(2) = dblResul(0) / 2
                        dblResul(3) = dblResul(0) / 2
                    Else
                        dblResul(1) = dblMontoExento
                        dblResul(2) = dblResul(0) - dblMontoExento
                        dblResul(3) = dblMontoExento
                    End If
                End If


                ' Applies the cap across calls, since AcumEx is exempt already granted. In the
                ' example above, AcumEx 500 plus 600 is 1100, which exceeds 1000. The exempt part
                ' then drops to 500, the taxable part becomes 700 and slot 3 becomes 1000. The
                ' remainder is floored at 0 once AcumEx alone passes the cap.
                If AcumEx + dblResul(3) > dblMontoExento Then
                    dblResul(1) = dblMontoExento - AcumEx
                    If dblResul(1) < 0 Then dblResul(1) = 0
                    dblResul(2) = dblResul(0) - dblResul(1)
                    dblResul(3) = dblMontoExento
                Else
                    ' Under the cap, slot 3 carries the new running exempt so the caller can pass
                    ' it back as AcumEx next time.
                    dblResul(3) = AcumEx + dblResul(3)

                End If

            End If

            Return dblResul

        Catch ex As Exception
            ' After the message the function ends without Return, so the caller receives Nothing
            ' instead of an array.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_, but here the exempt units come from Dias and not from the
    ''' caller.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal Dias As Double,
                                 ByVal MontoAnterior As Double,
                                 ByVal nExentos As Double,
                                 ByVal AcumEx As Double,
                                 ByVal ExentoUMA As Boolean) As Double()
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim dblMontoMinimoExento As Double
        Dim dblMontoExento As Double
        Dim dblResul(4) As Double
        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO


            If Dias > 0 Then
                dblMontoMinimoExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Rounds Dias up to whole days to set the units, so 2.5 gives Fix 2 plus 1, which
                ' is 3, and 3.0 stays 3. The nExentos value passed in is overwritten.
                nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))

                dblMontoExento = dblMontoMinimoExento * 5 * nExentos

                ' With SueldoDiario 400 and Dias 2.5, the total is 400*2*2.5 = 2000. With
                ' reference 200, the cap is 200*5*3 = 3000.
                dblResul(0) = TRABAJADOR.SueldoDiario * 2 * Dias

                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    dblResul(1) = dblResul(0)
                    dblResul(3) = dblResul(0)
                Else

                    If (dblResul(0) / 2) <= dblMontoExento Then
                        dblResul(1) = dblResul(0) / 2
                        dblResul(2) = dblResul(0) / 2
                        dblResul(3) = dblResul(0) / 2
                    Else
                        dblResul(1) = dblMontoExento
                        dblResul(2) = dblResul(0) - dblMontoExento
                        dblResul(3) = dblMontoExento
                    End If
                End If

                ' The running exempt cap works exactly as in SUB_DESCANSO_, with slot 3 returned
                ' as the new accumulation.
                If AcumEx + dblResul(3) > dblMontoExento Then
                    dblResul(1) = dblMontoExento - AcumEx
                    If dblResul(1) < 0 Then dblResul(1) = 0
                    dblResul(2) = dblResul(0) - dblResul(1)
                    dblResul(3) = dblMontoExento
                Else
                    dblResul(3) = AcumEx + dblResul(3)
                End If

            End If

            Return dblResul

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Fully taxable concept: Total becomes Cap1 only when captured, otherwise it keeps whatever
    ''' value the collection already holds.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                'El campo capturado indica si el concepto corresponde al periodo o retroactivo
                'por ello, si es retroactivo se toma el campo Cap1 como en 09 incapacidades
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If


                ' PGR1 is accumulated with +=, so it only reflects this concept once if the method
                ' runs once per calculation.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fixed overtime is calculated only when "10C" is captured; otherwise nothing changes,
    ''' including EX10 and EXEN. This concept is not added to PGR1.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim dblMontoTotalExento As Double
        Dim dblMontoMinimoExento As Double
        Dim dblMontoExento As Double
        Try
            PERIODO = mPERIODO

            With mCONCEPTOS

                TRABAJADOR = mTRABAJADOR

                If .Item("10C").Capturado Then
                    ' Cap1 hours are paid at double the hourly rate, taken as a seventh of the
                    ' daily salary. For example, Cap1 3 and SueldoDiario 700 give 3*100*2 = 600.
                    .Item("10C").Total = .Item("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    ' Here the reference is chosen by the concept's AplicaUma text being "SI", and
                    ' the cap is five references with no multiplier for days.
                    dblMontoMinimoExento = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    dblMontoExento = dblMontoMinimoExento * 5

                    ' A zero total skips the split, so Exento and Gravado keep the zeros set above
                    ' and nothing is added to EX10 or EXEN.
                    If .Item("10C").Total <> 0 Then
                        ' Unlike the private helpers, the minimum-wage test here uses the chosen
                        ' reference, which is UMA when AplicaUma is "SI".
                        If TRABAJADOR.SueldoDiario <= dblMontoMinimoExento Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If (.Item("10C").Total / 2) <= dblMontoExento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = dblMontoExento
                                .Item("10C").Gravado = .Item("10C").Total - dblMontoExento
                            End If

                            ' Reads the exempt amounts already stored for "10", "17" and "18". The
                            ' result therefore depends on whether those concepts were calculated
                            ' before this one.
                            dblMontoTotalExento = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                            ' When those exempt amounts together exceed the cap, no part of 10C is
                            ' exempt and the whole total becomes taxable.
                            If dblMontoTotalExento > dblMontoExento Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If

                        End If

                        ' Both running exempt totals receive the final exempt amount, which may be
                        ' 0 after the check above.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_10A_HorasDobles: a captured Cap1 replaces Total, and the amount is fully
    ''' taxable and added into PGR1.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1

                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Executive compensation only for companies "001" to "005". A nonzero captured Cap1 is paid as
    ''' entered. A captured Cap1 of zero with Cap3 = 1, or no capture at all, triggers the
    ''' proportional calculation. Any other captured case pays 0. The result is fully taxable and is
    ''' not added to PGR1.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Dim dblMontoTope As Double
        Dim intDiasMes As Integer
        Dim dblProporcional As Double
        Dim dblMontoDiario As Double

        Dim UMA As Double

        Dim Q1 As Double = 0
        Dim Q2 As Double = 0
        Dim MajustaPr As Boolean = False

        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                ' UMA holds whichever reference AplicaUma picks, so it may in fact be the minimum
                ' wage.
                UMA = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                intDiasMes = PERIODO.Dias
                dblMontoDiario = 0
                ' Total is reset to 0 before any branch, so workers from other companies, and
                ' every early exit below, end with a zero Total.
                .Item("13").Total = dblMontoDiario
                If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "002" Or TRABAJADOR.ClaveCompania.Trim = "003" Or TRABAJADOR.ClaveCompania.Trim = "004" Or TRABAJADOR.ClaveCompania.Trim = "005" Then
                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            dblMontoDiario = mCONCEPTOS.Item("13").Total
                        ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                            MajustaPr = True
                        Else
                            dblMontoDiario = 0
                            mCONCEPTOS.Item("13").Total = dblMontoDiario
                        End If
                    Else
                        MajustaPr = True
                    End If

                    If MajustaPr Then
                        Dim dtrDatosEx() As DataRow

                        ' Single quotes in the worker key are doubled so the DataTable.Select
                        ' filter string stays valid.
                        dtrDatosEx = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                        Dim blnPagaComp As Boolean = False
                        If dtrDatosEx.Length > 0 Then
                            ' The worker is paid only when a row exists and COMP_EJECUTIVA is set;
                            ' a missing row or DBNull means no payment.
                            blnPagaComp = IIf(Not IsDBNull(dtrDatosEx(0)("COMP_EJECUTIVA")), dtrDatosEx(0)("COMP_EJECUTIVA"), False)
                        End If
                        If blnPagaComp Then
                            ' InStr looks for the key anywhere in the exclusion text, with no
                            ' delimiters. Exit Function leaves Total at 0 and does not set Exento
                            ' or Gravado.
                            If InStr(gPARAMS02.NoPagaFondoDepto, TRABAJADOR.ClaveDepartamento.Trim) Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, TRABAJADOR.ClavePuesto.Trim) Then Exit Function

                            dblProporcional = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            Q1 = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                            Q2 = .Item("DAUS").Total
                            ' Payable days are DVIG + DVAC + DIASC + DPEND - DAUS + DIASO, floored
                            ' at 0 on the next line.
                            dblProporcional = .Item("DVIG").Total + Q1 - Q2
                            dblProporcional += .Item("DIASO").Total
                            If dblProporcional <= 0 Then dblProporcional = 0

                            Dim Pv = 0.13
                            ' The cap simplifies to UMA*1.3 per day and the payment to 13% of
                            ' daily salary per day. For example, UMA 100, salary 1500 and 15 days
                            ' give a cap of 1950 against 2925, so 1950 is paid.
                            dblMontoTope = UMA * 10 * 30 * 0.13 / 30 * dblProporcional
                            dblMontoDiario = TRABAJADOR.SueldoDiario * 0.13 * dblProporcional

                            If (dblMontoDiario > dblMontoTope) Then
                                dblMontoDiario = dblMontoTope
                            End If

                            ' Cap2 keeps the calculated amount next to Total, which distinguishes
                            ' it from a captured Cap1.
                            .Item("13").Cap2 = dblMontoDiario
                            .Item("13").Total = dblMontoDiario

                        End If

                    End If

                    .Item("13").Exento = 0
                    ' Gravado takes dblMontoDiario, which is 0 when the proportional path found no
                    ' payment flag.
                    .Item("13").Gravado = dblMontoDiario
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1

                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike its siblings, this method checks whether Cap1 is nonzero and ignores Capturado. A
    ''' zero Cap1 keeps the existing Total, which is still added into PGR1.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                If mCONCEPTOS.Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If

                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Double shifts pay Cap1 times twice the daily salary, then add Cap2 as an extra amount. For
    ''' example, Cap1 2, salary 400 and Cap2 50 give 1600 + 50 = 1650, all of it taxable.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("15").Capturado Then

                    If Not .Item("15").Cap1 = 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' Cap2 is added with +=, on top of the freshly computed Total.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 counts days at the daily salary, and Cap2 is a direct amount used only
    ''' when Cap1 is zero. When not captured, the previous Total is kept. The concept is not added
    ''' to PGR1 or EXEN.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If Not .Item("16").Cap1 = 0 Then
                        .Item("16").Total = .Item("16").Cap1 * TRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2

                    End If


                End If

                'El dsi (901) siempre es Exento
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0

            End With


        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total, then Cap2 is always added on top. The amount is fully
    ''' taxable, but unlike 16B and 17B it is not added to PGR1.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as 16A except that the final Total also goes into PGR1.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same calculation as 16B, for concept "17B".
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holiday pay is Cap1 days at double salary plus Cap2, whatever Capturado says. Half of the
    ''' total may be exempt, up to five references when Cap1 is below 2 and ten otherwise.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            With mCONCEPTOS
                Dim UMA As Double
                UMA = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                .Item("17").Total = .Item("17").Cap1 * TRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                If .Item("17").Cap1 < 2 Then

                    ' For example, Cap1 1, salary 600 and UMA 100 give a total of 1200. Half of
                    ' it, 600, exceeds 500, so 500 is exempt and 700 taxable. With Cap1 3 the
                    ' total is 3600, its half 1800 exceeds 1000, and 1000 is exempt.
                    If ((.Item("17").Total / 2) > (UMA * 5)) Then
                        .Item("17").Exento = UMA * 5
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If

                Else
                    If ((.Item("17").Total / 2) > (UMA * 10)) Then
                        .Item("17").Exento = UMA * 10
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                End If

                ' EX17 is assigned, not accumulated, so it holds only this call's exempt amount,
                ' which p_10C_HORAS_EXTRAS_FIJAS_ later reads via "17".
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as p_17_FESTIVOTRABAJADO_, for worked rest days under "18" and "EX18", with the
    ''' cap doubling once Cap1 reaches 2.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO

            With mCONCEPTOS
                Dim UMA As Double
                UMA = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                .Item("18").Total = .Item("18").Cap1 * TRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If ((.Item("18").Total / 2) > (UMA * 5)) Then
                        .Item("18").Exento = UMA * 5
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                Else
                    If ((.Item("18").Total / 2) > (UMA * 10)) Then
                        .Item("18").Exento = UMA * 10
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                End If

                ' EX18 is overwritten rather than added, and the exempt amount of "18" is one of
                ' the three inputs to the 10C cap.
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sunday premium: Sundays times daily salary times gPARAMS02.PrimaDominical, with the exempt
    ''' part capped at one reference per Sunday. Cap2 takes priority and skips every exclusion
    ''' check. Cap1 is used only when Cap2 is zero. When Capturado is set but both are zero, nothing
    ''' is calculated.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim UMA As Double, pDias As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            With mCONCEPTOS
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        ' Here the reference is chosen by the Boolean Exento_UMA, not by the
                        ' AplicaUma text used elsewhere.
                        UMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (UMA * .Item("19").Cap2) Then
                            .Item("EX19").Total = (UMA * .Item("19").Cap2)
                            .Item("19").Exento = (UMA * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf Not .Item("19").Cap1 = 0 Then
                        ' The key is wrapped in commas before the search, so an exclusion list
                        ' matches only entries that are comma-delimited on both sides. For
                        ' example, a list ",A,B," matches A and B. An excluded worker gets
                        ' Capturado cleared and no totals written.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : Exit Function

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            .Item("19").Capturado = False : Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") Then
                            .Item("19").Capturado = False : Exit Function
                        End If
                        ' si uno de los descansos es domingo
                        If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False : Exit Function
                        End If
                        .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        UMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' For example, Cap1 2, salary 500, PrimaDominical 0.25 and reference 100
                        ' give a total of 250 against a cap of 200, so 200 is exempt and 50
                        ' taxable. EX19 is assigned, not added.
                        If .Item("19").Total > (UMA * .Item("19").Cap1) Then
                            .Item("EX19").Total = (UMA * .Item("19").Cap1)
                            .Item("19").Exento = (UMA * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

#End Region

End Class
End Namespace
