' Computes individual payroll concepts for one worker and period. Each method reads captured
' inputs (Cap1 to Cap3, Capturado) from a concept collection keyed by code and writes that
' concept's Total, Exento and Gravado. Each method also folds its result into accumulator concepts
' in the same collection: the non-exempt part goes to PGR1 and the exempt part to EXEN, sometimes
' through a per-concept holder such as EX19 or EX21. The 21 methods read the Totals of 20 and 20A,
' so those must be computed first for current values to be used. Accumulators only grow through
' +=, so running a method twice on one collection counts its amount twice. Each method catches its
' own exceptions and shows them in a message box, keeping any updates already made.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULO.CLS_CALCULO_NOMINA.enumTIPO_CONCEPTO

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2, Cap3 as the amount, fully non-exempt. If all three
    ''' are zero, Total keeps whatever value it already had, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If

                ' The whole amount is added to PGR1 before Exento is set, because Exento is fixed
                ' at zero here and the full Total counts as non-exempt.
                .Item("PGR1").Total += .Item("13").Total

                .Item("13").Exento = 0.0
                .Item("13").Gravado = (.Item("13").Total) - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works like concept 13 on its own code 13A: the first non-zero capture wins, all of it is
    ''' non-exempt and added to PGR1.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0.0
                .Item("13A").Gravado = (.Item("13A").Total) - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the amount by capture field: Cap1 is the non-exempt part and Cap2 the exempt part.
    ''' For example, Cap1 = 1000 and Cap2 = 200 give Total 1200, PGR1 +1000, EXEN +200, Gravado
    ''' 1000, Exento 200.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lmPAGAR As Double
                Dim lmEXENTO As Double
                lmPAGAR = 0
                lmEXENTO = 0
                If .Item("14").Cap1 <> 0 Then
                    lmPAGAR = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    lmEXENTO = .Item("14").Cap2
                End If

                ' Unlike the other concepts here, Total is the sum of both parts, so Exento plus
                ' Gravado always equals Total.
                .Item("14").Total = (lmPAGAR) + (lmEXENTO)

                .Item("PGR1").Total += lmPAGAR
                .Item("EXEN").Total += lmEXENTO

                .Item("14").Exento = lmEXENTO
                .Item("14").Gravado = lmPAGAR
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays Cap1 units at twice the daily wage. For example, Cap1 = 3 and SueldoDiario = 400 give 3
    ''' × 800 = 2400. When the concept is captured with Cap1 = 0 the total is forced to 0. The
    ''' uncaptured formula also yields 0 when Cap1 is 0.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' The whole amount goes to PGR1 because Exento is set to zero just below.
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0.0
                .Item("15").Gravado = (.Item("15").Total) - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero rule as concept 13, applied to code 16. If no capture is non-zero, the
    ''' existing Total is kept and added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If

                .Item("PGR1").Total += .Item("16").Total

                .Item("16").Exento = 0.0
                .Item("16").Gravado = (.Item("16").Total) - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the concept from a day count times daily wage times the gPARAMS02.PrimaDominical
    ''' factor, then caps the exempt part at one minimum wage per day. Cap2 takes priority over
    ''' Cap1. Nothing is computed when both are zero and the concept is not captured, yet EX19 is
    ''' still added to EXEN at the end.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lmSALARIO_MINIMO As Double
        Try
            With mTRABAJADOR
                Dim lmPERIODO As CLS_PERIODO
                lmPERIODO = mPERIODO
                With mCONCEPTOS

                    ' A captured concept with both Cap1 and Cap2 at zero passes this test but
                    ' matches neither inner branch, so 19 keeps its previous values.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        If .Item("19").Cap2 <> 0 Then
                            ' Example: Cap2 = 2, SueldoDiario = 500, PrimaDominical = 0.25 give
                            ' Total 250. With a minimum wage of 200 the exempt cap is 400. Since
                            ' 250 is not above it, all 250 is exempt and nothing goes to PGR1.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            lmSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, lmPERIODO)
                            ' Only the excess over the cap reaches PGR1. Total 900 against a cap
                            ' of 400 puts 400 in EX19 and Exento, and 500 in PGR1 and Gravado.
                            If .Item("19").Total > (lmSALARIO_MINIMO * .Item("19").Cap2) Then
                                .Item("EX19").Total = lmSALARIO_MINIMO * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - (lmSALARIO_MINIMO * .Item("19").Cap2)
                                .Item("19").Exento = lmSALARIO_MINIMO * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The Cap1 path returns early if the worker's type, department or
                            ' position code occurs anywhere in the matching exclusion string
                            ' (InStr substring match). Returning early skips the EXEN addition
                            ' below and leaves 19 and EX19 untouched.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then Exit Function

                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                            lmSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, lmPERIODO)
                            If (.Item("19").Total) > (lmSALARIO_MINIMO * .Item("19").Cap1) Then
                                .Item("EX19").Total = lmSALARIO_MINIMO * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total) - (lmSALARIO_MINIMO * .Item("19").Cap1)
                                .Item("19").Exento = lmSALARIO_MINIMO * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If

                    ' Runs on every path that does not exit early, so EXEN also receives an EX19
                    ' value left from before when no branch above assigned it.
                    .Item("EXEN").Total += .Item("EX19").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices vacation days at the daily wage, taking the first non-zero of Cap1, Cap2, Cap3, or
    ''' else the DVAC day count. The Cap1 path also overwrites DVAC with Cap1. When DVAC is
    ''' positive, it adds extra days to concept 02 and SEPD.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Total = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    End If

                    If .Item("DVAC").Total > 0 Then
                        ' Adds one day to 02 for every six vacation days, e.g. DVAC = 12 adds 2.
                        ' Fractions are kept, so DVAC = 9 adds 1.5.
                        .Item("02").Cap1 += .Item("DVAC").Total / 6
                        ' Multiplies the daily wage by the whole Cap1 of 02 after the increment,
                        ' so any days already in Cap1 are priced again here as well.
                        .Item("02").Total += mTRABAJADOR.SueldoDiario * .Item("02").Cap1
                        .Item("SEPD").Total += .Item("02").Cap1
                    End If

                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0.0
                    .Item("20").Gravado = (.Item("20").Total) - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Two modes. A captured concept is paid as Cap1 days at the daily wage or as the Cap2 amount.
    ''' Otherwise the vacation entitlement is prorated over the days from the last anniversary to
    ''' the termination date. Either way the amount is fully non-exempt and added to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim datFECHA_INGRESO_ANUAL As Date
        Dim llDIAS As Integer
        Dim llTASA_PROPORCIONAL As Double
        Dim llPROPORCIONAL_VAC As Double
        Dim llMONTO_VACACIONES As Double
        Dim MONTO_PRIMA_VACACIONAL As Double

        With mTRABAJADOR
            Dim mEMPLEADO As CLS_TRABAJADORc
            mEMPLEADO = mTRABAJADOR

            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO
                Try
                    If (.Item("20A").Capturado) Then
                        If (.Item("20A").Cap1 <> 0) Then
                            .Item("20A").Total = .Item("20A").Cap1 * mEMPLEADO.SueldoDiario
                        ElseIf (.Item("20A").Cap2 <> 0) Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If

                        mCONCEPTO = .Item("PGR1")
                        mCONCEPTO.Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    Else

                        ' The anniversary date comes from fnUltimoAniversario on the hire date. If
                        ' the termination date precedes it, the start moves back one year so the
                        ' counted span never starts after termination.
                        datFECHA_INGRESO_ANUAL = fnUltimoAniversario(mEMPLEADO.FechaIngreso)
                        'PARA CUALQUIER CASO QUE NO TENGA MAS DE UN AÑO
                        If mEMPLEADO.FechaBaja < datFECHA_INGRESO_ANUAL Then
                            datFECHA_INGRESO_ANUAL = DateAdd(DateInterval.Year, -1, datFECHA_INGRESO_ANUAL)
                        End If

                        ' Counts both end dates inclusively. An anniversary and termination on the
                        ' same day give llDIAS = 1.
                        llDIAS = DateDiff(DateInterval.Day, datFECHA_INGRESO_ANUAL, mEMPLEADO.FechaBaja) + 1
                        llTASA_PROPORCIONAL = mEMPLEADO.PrestacionVacaciones / 365
                        ' Example: PrestacionVacaciones = 12 and llDIAS = 146 give 12 / 365 × 146
                        ' = 4.8 days. At SueldoDiario 300 that is 1440, stored as Total, with 4.8
                        ' written back to Cap1.
                        llPROPORCIONAL_VAC = llTASA_PROPORCIONAL * llDIAS

                        llMONTO_VACACIONES = llPROPORCIONAL_VAC * mEMPLEADO.SueldoDiario
                        ' Reads the existing Total of 20A before Total is overwritten on the next
                        ' lines, and the result is not stored in any concept.
                        MONTO_PRIMA_VACACIONAL = (llMONTO_VACACIONES + .Item("20A").Total) * (mEMPLEADO.PrestacionPrimaVacacional / 100)

                        .Item("20A").Cap1 = llPROPORCIONAL_VAC
                        .Item("20A").Total = llMONTO_VACACIONES

                        mCONCEPTO = .Item("PGR1")
                        mCONCEPTO.Total += llMONTO_VACACIONES
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If


                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Picks the vacation premium method from gPARAMS02.TipoPrimaVacacional: "P" for the
    ''' proportional method, "A" for the anniversary method. Any other value computes nothing,
    ''' leaving 21, EX21 and the accumulators untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim lmPERIODO As CLS_PERIODO
                    lmPERIODO = mPERIODO
                    Dim lmCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                    lmCONCEPTOSANUALES = mCONCEPTOSANUALES

                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, lmPERIODO, mCONCEPTOS, lmCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, lmPERIODO, mCONCEPTOS, lmCONCEPTOSANUALES)
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the vacation premium, then splits it into exempt and non-exempt parts against a
    ''' limit of 15 minimum wages. When an annual collection is supplied, the limit is reduced by
    ''' the EX21 amount already accumulated this year. EX21 is then added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim lmPERIODO As CLS_PERIODO
                    lmPERIODO = mPERIODO
                    Dim lmCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                    lmCONCEPTOSANUALES = mCONCEPTOSANUALES

                    Dim lmLIMITE_EXENCION_VACACIONES As Double
                    lmLIMITE_EXENCION_VACACIONES = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 15

                    With mCONCEPTOS

                        ' Captured inputs: Cap1 days at 25% of the daily wage, a fixed Cap2
                        ' amount, or a Cap3 percentage of the vacation totals 20 plus 20A.
                        ' Uncaptured, the premium is 25% of those totals, so 20 and 20A must
                        ' already be computed.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * 0.25
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100))
                            Else
                                .Item("21").Total = 0
                            End If
                        Else
                            .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * 0.25)
                        End If

                        If Not lmCONCEPTOSANUALES Is Nothing Then
                            Dim mCONCEPTO_ANUAL As CLS_CONCEPTO
                            mCONCEPTO_ANUAL = lmCONCEPTOSANUALES.Item("EX21")
                            Dim lmEXENTO_ACUMULADO As Double

                            ' At the start of the year the full limit is used and the annual EX21
                            ' accumulation is ignored. Otherwise only what remains of the limit is
                            ' available.
                            If lmPERIODO.IsAnioInicio Then
                                lmEXENTO_ACUMULADO = lmLIMITE_EXENCION_VACACIONES
                            Else
                                lmEXENTO_ACUMULADO = lmLIMITE_EXENCION_VACACIONES - mCONCEPTO_ANUAL.AcumuladoAnual
                            End If

                            ' Clamping at zero keeps an exhausted limit from producing a negative
                            ' exempt amount. It also keeps the PGR1 share from exceeding the
                            ' premium itself.
                            If lmEXENTO_ACUMULADO < 0 Then lmEXENTO_ACUMULADO = 0

                            ' Example: a limit of 3000 with 2500 already accumulated leaves 500. A
                            ' premium of 800 then gives EX21 = 500 and PGR1 +300. A premium of 400
                            ' would be fully exempt.
                            If lmEXENTO_ACUMULADO > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = lmEXENTO_ACUMULADO
                                .Item("PGR1").Total += (.Item("21").Total) - (lmEXENTO_ACUMULADO)
                                .Item("21").Exento = lmEXENTO_ACUMULADO
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            'EN EL CALCULO NORMAL

                            If .Item("21").Total > lmLIMITE_EXENCION_VACACIONES And .Item("21").Total > 0 Then
                                .Item("EX21").Total = lmLIMITE_EXENCION_VACACIONES
                                .Item("PGR1").Total += (.Item("21").Total) - (lmLIMITE_EXENCION_VACACIONES)
                                .Item("21").Exento = lmLIMITE_EXENCION_VACACIONES
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If
                        ' EX21 reaches EXEN only here, after exactly one of the branches above has
                        ' set it.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the premium only in the period containing the hire anniversary. It uses days and a
    ''' percentage looked up by worker type and seniority, then splits exempt and non-exempt parts
    ''' exactly as the proportional method does. If FechaIngreso is Date.MinValue, the hire date
    ''' falls back to FechaAlta.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim llANTIGUEDAD As Double
                Dim mEMPLEADO As CLS_TRABAJADORc
                mEMPLEADO = mTRABAJADOR
                Dim lmPERIODO As CLS_PERIODO
                lmPERIODO = mPERIODO
                Dim lmCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                lmCONCEPTOSANUALES = mCONCEPTOSANUALES
                Dim llDIAS_VACACIONES As Integer = 0
                Dim llPORCENTAJE_PRIMA As Integer = 0

                Dim lmLIMITE_EXENCION_VACACIONES As Double
                ' 15 times the minimum wage returned for this worker and period. This is the
                ' yearly exempt cap applied below.
                lmLIMITE_EXENCION_VACACIONES = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 15

                Dim aRES() As DataRow
                Dim datFECHA_INGRESO As Date
                datFECHA_INGRESO = IIf(mEMPLEADO.FechaIngreso = Date.MinValue, mEMPLEADO.FechaAlta, mEMPLEADO.FechaIngreso)
                ' Only runs when the anniversary, taken as the hire day and month in the
                ' year the period ends, falls within the period and hire is before the period
                ' start. Otherwise concept 21 and EX21 keep their earlier values, but EX21 is
                ' still added to EXEN below.
                Dim datANIVERSARIO As Date = New Date(lmPERIODO.FechaFinal.Year, datFECHA_INGRESO.Month, datFECHA_INGRESO.Day)
                If datFECHA_INGRESO < lmPERIODO.FechaInicial And lmPERIODO.FechaInicial <= datANIVERSARIO And lmPERIODO.FechaFinal >= datANIVERSARIO Then
                    ' Seniority in whole years is measured up to two months before the period
                    ' start, then incremented. Example: hire 2015-03-10, period start 2020-03-01,
                    ' cut-off 2020-01-01, about 1758 days / 365 = 4.8, truncated to 4, plus 1
                    ' gives 5.
                    llANTIGUEDAD = DateDiff(DateInterval.Day, datFECHA_INGRESO, (lmPERIODO.FechaInicial).AddMonths(-2)) / 365
                    llANTIGUEDAD = Decimal.Truncate(llANTIGUEDAD)
                    llANTIGUEDAD = llANTIGUEDAD + 1
                    ' Filters the integration table by worker type, with single quotes doubled for
                    ' the DataTable expression syntax, and by the seniority computed above. Only
                    ' the first matching row is used.
                    aRES = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & llANTIGUEDAD & "'")
                    ' With no matching row, the days and percentage stay 0, so the premium below
                    ' is 0 and is treated as fully exempt.
                    If aRES.Length > 0 Then
                        llDIAS_VACACIONES = aRES(0)("dias_vacaciones")
                        llPORCENTAJE_PRIMA = aRES(0)("porcentaje_prima")
                    End If

                    ' Example: 12 days × SueldoDiario 400 × 25 / 100 = 1200.
                    .Item("21").Total = llDIAS_VACACIONES * mEMPLEADO.SueldoDiario * (llPORCENTAJE_PRIMA / 100)

                    If Not lmCONCEPTOSANUALES Is Nothing Then
                        Dim mCONCEPTO_ANUAL As CLS_CONCEPTO
                        mCONCEPTO_ANUAL = lmCONCEPTOSANUALES.Item("EX21")
                        Dim lmEXENTO_ACUMULADO As Double

                        If lmPERIODO.IsAnioInicio Then
                            lmEXENTO_ACUMULADO = lmLIMITE_EXENCION_VACACIONES
                        Else
                            ' Same remaining-limit rule as the proportional method. The full limit
                            ' applies at the start of the year, otherwise the limit minus the EX21
                            ' already accumulated, clamped at zero below.
                            lmEXENTO_ACUMULADO = lmLIMITE_EXENCION_VACACIONES - mCONCEPTO_ANUAL.AcumuladoAnual
                        End If

                        If lmEXENTO_ACUMULADO < 0 Then lmEXENTO_ACUMULADO = 0

                        If lmEXENTO_ACUMULADO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = lmEXENTO_ACUMULADO
                            .Item("PGR1").Total += (.Item("21").Total) - (lmEXENTO_ACUMULADO)
                            .Item("21").Exento = lmEXENTO_ACUMULADO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else
                        'equivalente a 15 salarios minimos
                        If .Item("21").Total > lmLIMITE_EXENCION_VACACIONES And .Item("21").Total > 0 Then
                            .Item("EX21").Total = lmLIMITE_EXENCION_VACACIONES
                            .Item("PGR1").Total += (.Item("21").Total) - (lmLIMITE_EXENCION_VACACIONES)
                            .Item("21").Exento = lmLIMITE_EXENCION_VACACIONES
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                End If

                ' Outside the anniversary period this adds whatever EX21 already holds, since
                ' nothing above changed it.
                .Item("EXEN").Total += .Item("EX21").Total

            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For a captured concept the premium is Cap1 days × daily wage × Cap2 percent, which needs
    ''' both to be non-zero, or else the fixed Cap3 amount. Example: Cap1 = 6, SueldoDiario = 400,
    ''' Cap2 = 25 give 600. An uncaptured concept, or one matching neither rule, keeps its earlier
    ''' Total, which is still added to PGR1 in full.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mEMPLEADO As CLS_TRABAJADORc
                mEMPLEADO = mTRABAJADOR
                Dim lmPERIODO As CLS_PERIODO
                lmPERIODO = mPERIODO
                If .Item("21A").Capturado Then
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mEMPLEADO.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0.0
                .Item("21A").Gravado = (.Item("21A").Total) - .Item("21A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured concept pays Cap1 directly. Otherwise the amount comes from the
    ''' bono_productividad column of the worker's row in gdtDATOsEXTRAS, with DBNull read as 0. It
    ''' is paid only in periods whose category starts with "Q", and only for the specific worker
    ''' keys and sequence numbers listed. In every other case Total keeps its earlier value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mEMPLEADO As CLS_TRABAJADORc
                mEMPLEADO = mTRABAJADOR
                Dim lmPERIODO As CLS_PERIODO
                lmPERIODO = mPERIODO

                If .Item("22").Capturado Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    Dim lmMONTO_PRODUCTIVIDAD As Double
                    Dim llRES() As DataRow
                    lmMONTO_PRODUCTIVIDAD = 0
                    ' The worker key has single quotes doubled so the DataTable Select filter
                    ' parses. Only the first matching row is read.
                    llRES = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mEMPLEADO.Clave.Trim.Replace("'", "''") & "'")
                    If llRES.Length > 0 Then
                        lmMONTO_PRODUCTIVIDAD = IIf(Not IsDBNull(llRES(0).Item("bono_productividad")), llRES(0).Item("bono_productividad"), 0)
                    End If

                    'EN EL CASO DE JALSARA SOLO LE APLICA A LOS DE LA SUCURSAL
                    If Mid(lmPERIODO.Categoria, 1, 1) = "Q" Then
                        'Quincenales
                        If lmPERIODO.SecuenciaActual = 2 Then
                            If mEMPLEADO.Clave.Trim = "000006" Or mEMPLEADO.Clave.Trim = "000199" Or mEMPLEADO.Clave.Trim = "000307" Then
                                .Item("22").Total = lmMONTO_PRODUCTIVIDAD
                            End If
                        End If

                        If lmPERIODO.SecuenciaActual = 1 Then
                            If mEMPLEADO.Clave.Trim = "000302" Then
                                .Item("22").Total = lmMONTO_PRODUCTIVIDAD
                            End If
                        End If
                    End If

                End If

                ' Exento is zero, so Gravado equals Total. No accumulator is updated in this
                ' method.
                .Item("22").Exento = 0.0
                .Item("22").Gravado = (.Item("22").Total) - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function


End Class
