' Computes a worker's payroll perception concepts for one period. Each public p_ method reads the
' capture fields (Capturado, Cap1, Cap2, Cap3) of one item in the concept collection, sets its
' Total, and splits that total into Exento and Gravado. Many of them also add into shared
' accumulator items such as "PGR1", "EX10" and "EXEN", or overwrite "EX17", "EX18" and "EX19".
' Exempt caps are multiples of a daily base from gPARAMS02: UMA_Diario or SalarioMinimoDf, chosen
' per concept by its AplicaUma or Exento_UMA flag. Order matters: p_10C_HORAS_EXTRAS_FIJAS_ reads
' the Exento of "10", "17" and "18", and p_13_COMPENSACION_EJECUTIVA_ reads day counters, so those
' items must be filled first. Exceptions are caught inside each method and shown in a message box.
Imports LORVAVEX.ESPIRIT.CONTROL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_028 : Implements I_FORMULARIO
    
    ''' <summary>
    ''' Splits pay for days worked at double rate into a five-slot array (indices 0 to 4). Slot 0 is
    ''' the gross amount, slot 1 the exempt part for this call, slot 2 the taxable part, and slot 3
    ''' the running exempt total after adding AcumEx. The cap is five base days per nExentos unit.
    ''' Example: SueldoDiario 500, Dias 2, nExentos 2 and base 100 give TopDEx 1000 and gross 2000.
    ''' Half of that (1000) fits the cap, so slots 1, 2 and 3 are 1000. With AcumEx 300, 1300
    ''' exceeds 1000, so slot 1 drops to 700 and slot 3 becomes 1000. On an exception it returns
    ''' Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TopExento As Double, TopDEx As Double
            Dim Montos(4) As Double
            ' With zero or negative days the array is returned with every slot at zero.
            If Dias > 0 Then
                TopExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                TopDEx = TopExento * 5 * nExentos
                Montos(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                ' At or below SalarioMinimoDf, the whole gross amount is exempt and slot 2 stays
                ' zero.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Montos(1) = Montos(0)
                    Montos(3) = Montos(0)
                Else
                    ' Above the minimum, half the gross is exempt up to TopDEx, and the rest of
                    ' the gross is taxable.
                    If Montos(0) / 2 <= TopDEx Then
                        Montos(1) = Montos(0) / 2
                        Montos(2) = Montos(0) / 2
                        Montos(3) = Montos(0) / 2
                    Else
                        Montos(1) = TopDEx
                        Montos(2) = Montos(0) - TopDEx
                        Montos(3) = TopDEx
                    End If
                End If
                ' Keeps the exempt amount accumulated across calls within TopDEx: slot 1 becomes
                ' the room left under the cap (never below zero), and slot 3 is pinned at the cap.
                If AcumEx + Montos(3) > TopDEx Then
                    Montos(1) = TopDEx - AcumEx
                    If Montos(1) < 0 Then Montos(1) = 0
                    Montos(3) = TopDEx
                Else
                    Montos(3) = AcumEx + Montos(3)
                End If
            End If
            Return Montos
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except that the nExentos argument is replaced by the day count
    ''' rounded up. The cap then grows with every started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TopExento As Double, TopDEx As Double
            Dim Montos(4) As Double
            If Dias > 0 Then
                TopExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds partial days up: Dias 2.5 truncates to 2, the fraction 0.5 is above zero,
                ' so nExentos is 3. Dias 2 stays 2.
                nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                TopDEx = TopExento * 5 * nExentos
                Montos(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Montos(1) = Montos(0)
                    Montos(3) = Montos(0)
                Else
                    If Montos(0) / 2 <= TopDEx Then
                        Montos(1) = Montos(0) / 2
                        Montos(2) = Montos(0) / 2
                        Montos(3) = Montos(0) / 2
                    Else
                        Montos(1) = TopDEx
                        Montos(2) = Montos(0) - TopDEx
                        Montos(3) = TopDEx
                    End If
                End If
                If AcumEx + Montos(3) > TopDEx Then
                    Montos(1) = TopDEx - AcumEx
                    If Montos(1) < 0 Then Montos(1) = 0
                    Montos(3) = TopDEx
                Else
                    Montos(3) = AcumEx + Montos(3)
                End If
            End If
            Return Montos
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the Total already on the item is kept. The amount
    ''' is added to the "PGR1" accumulator, so running this more than once in a calculation adds it
    ''' again. The concept is entirely taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' TOTAL DE PERCEPCIONES
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                ' GRAVADOS COMPLETO FONACOT
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 times a seventh of the daily wage, doubled. Example: Cap1 3 and SueldoDiario
    ''' 700 give 3 × 100 × 2 = 600. Exempt and taxable are reset to zero before the split, so an
    ''' uncaptured item contributes nothing to "EX10" or "EXEN".
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADORc
                    TRABAJADOR = mTRABAJADOR
                    ' TOTAL DE PERCEPCIONES
                    If .Item("10C").Capturado Then
                        .Item("10C").Total = .Item("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        Dim ExentoUMA As Double, TopExento As Double, TopDEx As Double
                        ' The exemption base follows the item's AplicaUma text. The cap for this
                        ' concept is five times that base.
                        ExentoUMA = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        TopExento = ExentoUMA * 5
                        ' A zero total leaves Exento and Gravado at zero and skips the
                        ' accumulators.
                        If .Item("10C").Total = 0 Then Exit Function
                        ' Here the wage is compared with the chosen base itself, not with
                        ' SalarioMinimoDf as the private helpers do. At or below it, the whole
                        ' total is exempt.
                        If TRABAJADOR.SueldoDiario <= ExentoUMA Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Example: total 600 and base 100 give a cap of 500. Half the total
                            ' (300) fits, so Exento 300 and Gravado 300. A total of 1200 would
                            ' give Exento 500 and Gravado 700.
                            If .Item("10C").Total / 2 <= TopExento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = TopExento
                                .Item("10C").Gravado = .Item("10C").Total - TopExento
                            End If
                            Dim ExentosFijos As Double
                            ' Reads exempt amounts that p_10, p_17_FESTIVOTRABAJADO_ and
                            ' p_18_DESCANSOTRABAJADO_ set on their items, so they must run before
                            ' this method. The test is strict: a sum equal to the cap still lets
                            ' 10C keep its exemption.
                            ExentosFijos = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If ExentosFijos > TopExento Then
                                ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' Adds to both exempt accumulators, so each run adds the exempt amount
                        ' again.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as p_10A_HorasDobles: a captured Cap1 sets Total, the total is
    ''' added to "PGR1", and the concept is fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                ' TOTAL DE PERCEPCIONES
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                ' GRAVADOS COMPLETO FONACOT
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calculates concept "13" only for the five company keys listed below; for any other company,
    ''' Total is left at zero. A non-zero Cap1 is used as entered. Otherwise, when the item is
    ''' uncaptured, or captured with Cap1 zero and Cap3 = 1, the amount is computed from days and
    ''' wage for workers flagged in gdtDATOsEXTRAS. A captured item with Cap1 zero and any other
    ''' Cap3 yields zero. The concept is fully taxable.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ExentoUMA As Double, FaltasGlobales As Double = 0, AusenciasTotales As Double = 0
        Dim NoCapturado As Boolean = False
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ExentoUMA = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Dias As Integer = PERIODO.Dias
                Dim Percepciones As Double = 0, DiasTrab As Double, DTR As Double, iSalario As Double
                ' Total is cleared before any branch, so paths that compute nothing end with zero.
                .Item("13").Total = Percepciones
                If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "002" Or TRABAJADOR.ClaveCompania.Trim = "003" Or TRABAJADOR.ClaveCompania.Trim = "004" Or TRABAJADOR.ClaveCompania.Trim = "005" Then
                    If mCONCEPTOS.Item("13").Capturado Then
                        If Not mCONCEPTOS.Item("13").Cap1 = 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            Percepciones = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                NoCapturado = True
                            Else
                                Percepciones = 0
                                mCONCEPTOS.Item("13").Total = Percepciones
                            End If
                        End If
                    Else
                        NoCapturado = True
                    End If
                    If NoCapturado Then


                        ' Finds the worker's extra-data row by key. Single quotes are doubled so
                        ' the key is a valid DataTable filter literal.
                        Dim dtRows As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        Dim lPAGO_COMP_EJEC As Boolean = False
                        ' Only the first matching row is read. A DBNull flag, or no row at all,
                        ' means the worker is not paid this concept.
                        If dtRows.Length > 0 Then lPAGO_COMP_EJEC = IIf(Not IsDBNull(dtRows(0).Item("COMP_EJECUTIVA")), dtRows(0).Item("COMP_EJECUTIVA"), False)

                        If lPAGO_COMP_EJEC Then
                            ' A match is a plain substring search of the trimmed key in the
                            ' parameter text. A match jumps past the Exento/Gravado assignment to
                            ' Final, leaving Total at zero.
                            If InStr(gPARAMS02.NoPagaFondoDepto, TRABAJADOR.ClaveDepartamento.Trim) Then GoTo Final
                            If InStr(gPARAMS02.NoPagaFondoPuesto, TRABAJADOR.ClavePuesto.Trim) Then GoTo Final
                            DiasTrab = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            AusenciasTotales = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                            FaltasGlobales = .Item("DAUS").Total
                            ' Paid days = DVIG + DVAC + DIASC + DPEND − DAUS + DIASO, floored at
                            ' zero.
                            DTR = (.Item("DVIG").Total + AusenciasTotales - FaltasGlobales)

                            DTR += .Item("DIASO").Total
                            If DTR <= 0 Then DTR = 0
                            Dim pFacUms As Double, iFactorUMA As Double
                            pFacUms = 0.13
                            ' The cap simplifies to base × 1.3 × DTR. Example: base 100 and DTR 15
                            ' give 1950. A SueldoDiario of 1200 gives 1200 × 0.13 × 15 = 2340,
                            ' which is cut to 1950.
                            iSalario = ExentoUMA * 10 * 30 * pFacUms / 30 * DTR
                            Percepciones = TRABAJADOR.SueldoDiario * pFacUms * DTR
                            If Percepciones > iSalario Then Percepciones = iSalario
                            ' The computed amount is also written to Cap2, alongside Total.
                            .Item("13").Cap2 = Percepciones
                            .Item("13").Total = Percepciones
                        End If
                    End If
                    ' On the Cap1 path, Percepciones equals Cap1, so Gravado matches Total in
                    ' every branch that reaches here.
                    .Item("13").Exento = 0
                    .Item("13").Gravado = Percepciones
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
' Jump target for the exclusion checks. Code reaching it directly skips setting Exento and
' Gravado.
Final:
    End Function
    ''' <summary>
    ''' Same captured-amount pattern as p_12_COMPENSACION_SALARIO_, adding to "PGR1" and leaving the
    ''' concept fully taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' TOTAL DE PERCEPCIONES
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                ' GRAVADOS COMPLETO FONACOT
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike its neighbours, this method ignores Capturado: any non-zero Cap1 overwrites Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                ' TOTAL DE PERCEPCIONES
                If Not .Item("14").Cap1 = 0 Then .Item("14").Total = .Item("14").Cap1
                ' GRAVADOS COMPLETO FONACOT
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 days at double the daily wage, plus Cap2 as a direct amount. A captured item
    ''' with Cap1 zero drops the day part. Example: Cap1 1.5, SueldoDiario 400 and Cap2 50 give
    ''' 1250, which is added to "PGR1" as taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' When captured, a non-zero Cap1 is taken as days times the daily wage; otherwise Cap2 is used
    ''' as an amount. An uncaptured item keeps its prior Total. The whole total is exempt, and
    ''' nothing is added to "PGR1".
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If Not .Item("16").Cap1 = 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap2 is added on top of the captured Cap1. Unlike 16B and 17B, the total is not added to
    ''' "PGR1".
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' TOTAL DE PERCEPCIONES
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Total += .Item("16A").Cap2
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 plus Cap2 forms the total, which is added to "PGR1" and fully taxed.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' TOTAL DE PERCEPCIONES
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total += .Item("16B").Cap2
                ' GRAVADOS COMPLETO FONACOT
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_16B_COMPENSACION_TEMPORAL_, applied to item "17B".
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' TOTAL DE PERCEPCIONES
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total += .Item("17B").Cap2
                ' GRAVADOS COMPLETO FONACOT
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 days at double wage plus Cap2, whether or not the item is captured. Half the
    ''' total is exempt, up to five base days when Cap1 is below 2 and ten base days otherwise.
    ''' Example: Cap1 1, SueldoDiario 600, Cap2 0 and base 100 give Total 1200. Half is 600, which
    ''' is above the cap of 500, so Exento 500 and Gravado 700.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim PERIODO As CLS_PERIODO = mPERIODO
                    Dim ExentoUMA As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > ExentoUMA * 5 Then
                            .Item("17").Exento = ExentoUMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > ExentoUMA * 10 Then
                            .Item("17").Exento = ExentoUMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' "EX17" is overwritten rather than accumulated. p_10C_HORAS_EXTRAS_FIJAS_
                    ' later reads this item's Exento.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_17_FESTIVOTRABAJADO_ for item "18", writing its exemption to "EX18".
    ''' p_10C_HORAS_EXTRAS_FIJAS_ also reads this item's Exento.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim PERIODO As CLS_PERIODO = mPERIODO
                    Dim ExentoUMA As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > ExentoUMA * 5 Then
                            .Item("18").Exento = ExentoUMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > ExentoUMA * 10 Then
                            .Item("18").Exento = ExentoUMA * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Premium for Sundays worked: days × SueldoDiario × PrimaDominical, exempt up to one base day
    ''' per Sunday. A non-zero Cap2 takes precedence and skips the exclusion checks; Cap1 is used
    ''' only when Cap2 is zero. Example: Cap1 2, SueldoDiario 500, PrimaDominical 0.25 and base 100
    ''' give Total 250 and a cap of 200, so Exento 200 and Gravado 50.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ExentoUMA As Double
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    ' The item is skipped entirely unless one of the day fields is non-zero or the
                    ' item is captured.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If Not .Item("19").Cap2 = 0 Then
                            .Item("19").Total = .Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ExentoUMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > ExentoUMA * .Item("19").Cap2 Then
                                .Item("EX19").Total = ExentoUMA * .Item("19").Cap2
                                .Item("19").Exento = ExentoUMA * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf Not .Item("19").Cap1 = 0 Then
                            ' The key is wrapped in commas so only whole list entries match. The
                            ' parameter list therefore needs commas around its first and last
                            ' entries too. An excluded worker gets Capturado cleared, and the
                            ' item's amounts are left as they were.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : GoTo Final
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : GoTo Final
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : GoTo Final

                            ' Workers whose rest day is Sunday, in either rest-day field, are
                            ' excluded in the same way.
                            If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : GoTo Final

                            .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ExentoUMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' "EX19" is overwritten, not added to, so it holds only this worker's
                            ' latest result.
                            If .Item("19").Total > ExentoUMA * .Item("19").Cap1 Then
                                .Item("EX19").Total = ExentoUMA * .Item("19").Cap1
                                .Item("19").Exento = ExentoUMA * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
' Jump target for the exclusions, skipping every amount assignment.
Final:
    End Function
End Class
