' Works out one worker's payroll concepts for a period, each keyed by a code in a shared concept
' collection. Each public routine reads the captured inputs (Capturado, Cap1, Cap2, Cap3) and the
' worker's daily salary, sets Total, and splits it into Exento and Gravado. The exempt limits come
' from gPARAMS02, using either the daily UMA or the minimum wage as the concept chooses. Several
' routines also add into shared accumulator items such as PGR1, EX10 and EXEN. Because all state
' lives in that mutated collection, call order matters: p_10C_HORAS_EXTRAS_FIJAS_ reads the exempt
' amounts that the 10, 17 and 18 routines leave behind.
Imports NAS = LORVAVEX.ESPIRIT
Imports Core = MinetraCore.v5
Imports Minetra = MinetraLogic.v5
Imports Processa = Procnasa.v5
Imports Procnasa.v5

Partial Public Class CLS_CALDENOR_034

    Implements I_FORMULARIO

#Region "SUBRUTINAS PRIVADAS"
    ''' <summary>
    ''' Returns double pay for rest days worked as a five-slot array: 0 is the gross, 1 the exempt
    ''' part for this call, 2 the taxed part and 3 the running exempt total. The limit Ex is five
    ''' times the chosen daily base times nExentos. Example: base 100, nExentos 1, salary 300, 2
    ''' days gives Ex 500 and gross 1200. Half the gross is 600, which exceeds 500, so the result is
    ''' exempt 500, taxed 700, running 500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double,
                    ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim DES(4) As Double
        Dim EMP As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Dim Sal_Exento, Ex As Double
        Try
            EMP = mTRABAJADOR
            PER = mPERIODO

            ' When Dias is zero or less, the array comes back all zeros.
            If Dias > 0 Then
                Sal_Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Ex = Sal_Exento * 5 * nExentos
                DES(0) = (EMP.SueldoDiario * 2) * Dias

                ' At or below the minimum wage the whole gross is exempt, and slot 2 stays 0. This
                ' test always uses the minimum wage, even when ExentoUMA picked the UMA for the
                ' limit.
                If EMP.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    DES(1) = DES(0)
                    DES(3) = DES(0)
                Else
                    If (DES(0) / 2) <= Ex Then
                        DES(1) = DES(0) / 2
                        DES(2) = DES(0) / 2
                        DES(3) = DES(0) / 2
                    Else
                        DES(1) = Ex
                        DES(2) = DES(0) - Ex
                        DES(3) = Ex
                    End If
                End If

                ' Caps the running exempt total at Ex. With AcumEx 200 and 500 computed this time,
                ' only 300 is granted and the running total becomes 500. Slot 2 keeps the value
                ' set above.
                If AcumEx + DES(3) > Ex Then
                    DES(1) = Ex - AcumEx
                    If DES(1) < 0 Then DES(1) = 0
                    DES(3) = Ex
                Else
                    DES(3) = AcumEx + DES(3)
                End If
            End If

            Return DES
        Catch exp As Exception
            ' After the message, the function returns Nothing instead of an array.
            MessageBox.Show("SUB_DESCANSO_ : " & exp.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_ for worked holidays, except that the passed nExentos is replaced
    ''' by the number of days rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double,
                    ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim DES(4) As Double
        Dim EMP As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Dim Sal_Exento, Ex As Double
        Try
            EMP = mTRABAJADOR
            PER = mPERIODO

            If Dias > 0 Then
                Sal_Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Rounds a fractional day count up. For example, 2.5 days counts as 3 limits, so
                ' Ex is 15 times the base, while exactly 2 days stays 2.
                nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                Ex = Sal_Exento * 5 * nExentos
                DES(0) = (EMP.SueldoDiario * 2) * Dias

                If EMP.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    DES(1) = DES(0)
                    DES(3) = DES(0)
                Else
                    If (DES(0) / 2) <= Ex Then
                        DES(1) = DES(0) / 2
                        DES(2) = DES(0) / 2
                        DES(3) = DES(0) / 2
                    Else
                        DES(1) = Ex
                        DES(2) = DES(0) - Ex
                        DES(3) = Ex
                    End If
                End If

                If AcumEx + DES(3) > Ex Then
                    DES(1) = Ex - AcumEx
                    If DES(1) < 0 Then DES(1) = 0
                    DES(3) = Ex
                Else
                    DES(3) = AcumEx + DES(3)
                End If
            End If

            Return DES
        Catch exp As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & exp.Message)
            Exit Function
        End Try
    End Function

#End Region

#Region "CONCEPTOS"
    ''' <summary>
    ''' Total is taken from Cap1 only when the concept is captured; otherwise the earlier Total is
    ''' kept. The whole amount is taxed. Each call adds Total to PGR1 again, so run it once per
    ''' calculation.
    ''' </summary>
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements Procnasa.v5.I_FORMULARIO.p_10A_HorasDobles
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_10A_HorasDobles : " & exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only for a captured concept. Cap1 is a count multiplied by the daily salary divided by
    ''' 7, doubled. For example, Cap1 3 with salary 700 gives 3 × 100 × 2 = 600. A concept that is
    ''' not captured keeps its earlier values.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_10C_HORAS_EXTRAS_FIJAS_
        Try
            Dim PER As CLS_PERIODO
            Dim TRA As CLS_TRABAJADORc
            Dim Sal_Minimo As Double
            Dim Sal_Exento As Double
            Dim SumExentos As Double

            With mCONCEPTOS
                PER = mPERIODO
                TRA = mTRABAJADOR
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (TRA.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    '*************Diferencia de salario minimo****************************
                    Sal_Exento = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Sal_Minimo = Sal_Exento * 5
                    '*********************************************************************
                    If .Item("10C").Total <> 0 Then
                        ' Unlike the helper routines, the all-exempt test here compares the salary
                        ' with the selected base (UMA or minimum wage), not always the minimum
                        ' wage.
                        If TRA.SueldoDiario <= Sal_Exento Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half the total is exempt, up to five times the base. With base 100
                            ' the cap is 500, so a total of 600 splits 300 exempt and 300 taxed.
                            If .Item("10C").Total / 2 <= Sal_Minimo Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = Sal_Minimo
                                .Item("10C").Gravado = .Item("10C").Total - Sal_Minimo
                            End If
                            'EXENTOS AUMA------10>10C+17+18-------
                            SumExentos = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            ' If the exemptions already recorded on 10, 17 and 18 together pass
                            ' the cap, this concept loses its whole exemption. Those concepts must
                            ' therefore be calculated first.
                            If SumExentos > Sal_Minimo Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        '*************************************************************
                        .Item("EX10").Total += .Item("10C").Exento
                        ' Adds to the running EX10 and EXEN totals rather than assigning, so a
                        ' second call counts the exemption twice.
                        .Item("EXEN").Total += .Item("10C").Exento

                    End If
                End If
            End With
        Catch exp As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_10A_HorasDobles: a captured Cap1 becomes Total, the whole amount is taxed,
    ''' and it is added to PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements Procnasa.v5.I_FORMULARIO.p_12_COMPENSACION_SALARIO_
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets Total to zero, then pays only for company keys 001 to 005. Other companies end with
    ''' Total 0, and their Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements Procnasa.v5.I_FORMULARIO.p_13_COMPENSACION_EJECUTIVA_
        Try
            Dim PER As CLS_PERIODO
            Dim TRA As CLS_TRABAJADORc
            With mCONCEPTOS
                PER = mPERIODO
                TRA = mTRABAJADOR
                Dim Exento As Double = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Dias_Aguinaldo As Integer = PER.Dias
                Dim DiasPagados As Double
                Dim Aguinaldo, AguinaldoDias, AguinaldoDiario, porcentaje As Double
                Dim DPAG, Ad_Exento As Double
                Dim flag As Boolean = False

                Aguinaldo = 0
                ' Clearing Total first means every early exit below leaves this concept at zero.
                .Item("13").Total = Aguinaldo

                '_______________________  NUEVO  POR TIPO DE COMPANIA _______________________
                'ULTIMA MODIFICACION 11/11/2009
                'objetivo hacerla que sea automatica y congruente
                If (TRA.ClaveCompania.Trim = "001" Or TRA.ClaveCompania.Trim = "002" Or TRA.ClaveCompania.Trim = "003" Or TRA.ClaveCompania.Trim = "004" Or TRA.ClaveCompania.Trim = "005") Then


                    ' A captured non-zero Cap1 is a fixed amount. A captured zero Cap1 calculates
                    ' only when Cap3 is 1 and otherwise pays nothing. A concept that is not
                    ' captured always goes to the calculation.
                    If mCONCEPTOS("13").Capturado Then
                        If mCONCEPTOS("13").Cap1 <> 0 Then
                            mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                            Aguinaldo = mCONCEPTOS("13").Total
                        Else
                            '-----NUEVO 28 NOVIEMBRE 2010-----------
                            '-----Meritos Operativos<c1 = 1, paga con relacion al CXC---------
                            If mCONCEPTOS("13").Cap3 = 1 Then
                                flag = True
                            Else
                                'SE AGREGO ELSE..PARA QUE SI EL CONCEPTO ESTA CAPTURADO NO CALCULE NADA
                                Aguinaldo = 0
                                mCONCEPTOS("13").Total = Aguinaldo
                            End If

                        End If
                    Else
                        flag = True

                    End If

                    If flag = True Then
                        ' Looks up the worker's extra-data row. The key's single quotes are
                        ' doubled so the DataTable filter expression stays valid.
                        Dim dr() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "'")
                        Dim CrystalActivo As Boolean = False
                        If dr.Length > 0 Then
                            ' A missing row or a null COMP_EJECUTIVA value counts as not active,
                            ' and nothing is calculated.
                            CrystalActivo = IIf(Not IsDBNull(dr(0)("COMP_EJECUTIVA")), dr(0)("COMP_EJECUTIVA"), False)
                        End If
                        If CrystalActivo Then


                            '*****************PROYECCION DE DIAS********************************************
                            ''------------modificacion nueva 20/nov/09 
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                            'dias vigencia 
                            DiasPagados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total ' dias vigencia calculado por arriba por formula ppc+ dias desSUMA DE DIAS DE VACACIONES EN CASO DE 10 Y 11 
                            DPAG = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total
                            Ad_Exento = mCONCEPTOS("DAUS").Total ' devoluciones de ausentismo pagadas en un periodo anterior
                            ' Days paid are days in force plus DVAC, DIASC and DPEND, minus DAUS,
                            ' plus DIASO on the next line. A negative sum is floored to 0.
                            DiasPagados = mCONCEPTOS("DVIG").Total + DPAG - Ad_Exento
                            'NUEVO ERES DIAS DE INCAPACIDAD
                            DiasPagados += mCONCEPTOS("DIASO").Total
                            If DiasPagados <= 0 Then DiasPagados = 0

                            porcentaje = 0.13
                            AguinaldoDiario = TRA.SueldoDiario * porcentaje
                            ' The cap works out to the base times 1.3 per paid day. Example: base
                            ' 100, salary 2000 and 15 days give 260 × 15 = 3900 against a cap of
                            ' 1950, so 1950 is paid.
                            AguinaldoDias = Exento * 10 * 30 * porcentaje / 30 * DiasPagados

                            Aguinaldo = AguinaldoDiario * DiasPagados
                            If Aguinaldo > AguinaldoDias Then Aguinaldo = AguinaldoDias
                            ' The calculated amount is kept in Cap2 as well as in Total.
                            .Item("13").Cap2 = Aguinaldo
                            .Item("13").Total = Aguinaldo
                        End If


                    End If
                    '
                    .Item("13").Exento = 0
                    ' The whole amount is taxed. Unlike the other compensations, it is not added
                    ' to PGR1.
                    .Item("13").Gravado = Aguinaldo

                    '
                End If
            End With
        Catch exp As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_10A_HorasDobles for concept 13A.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements Procnasa.v5.I_FORMULARIO.p_13A_COMPENSACION_EJECUTIVA_
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & exp.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses a non-zero Cap1, not the captured flag, to override Total. A zero Cap1 keeps the
    ''' earlier Total, which is still added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements Procnasa.v5.I_FORMULARIO.p_14_COMPENSACION_RENTA_
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

            End With
        Catch exp As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 shifts at double the daily salary, plus any extra amount in Cap2. A captured
    ''' concept with Cap1 zero starts from 0 before Cap2 is added. The result is fully taxed and not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements Procnasa.v5.I_FORMULARIO.p_15_TURNOS_DOBLES_
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is a day count multiplied by the daily salary; if Cap1 is zero, Cap2 is
    ''' taken as the amount instead. When not captured, the earlier Total is kept. The whole amount
    ''' is always exempt.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements Procnasa.v5.I_FORMULARIO.p_16_DEVOLUCION_FONACOT_
        Try
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch exp As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, Cap2 is added to the existing Total, so a repeated call keeps increasing
    ''' it. The result is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements Procnasa.v5.I_FORMULARIO.p_16A_COMPENSACION_GRATIFICACION_
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as p_16A_COMPENSACION_GRATIFICACION_ for concept 16B: Cap1 when captured, plus
    ''' Cap2, fully taxed, added to PGR1.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements Procnasa.v5.I_FORMULARIO.p_16B_COMPENSACION_TEMPORAL_
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as p_16A_COMPENSACION_GRATIFICACION_ for concept 17B.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements Procnasa.v5.I_FORMULARIO.p_17B_FESTIVO_SINDICAL_
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Recalculates on every call, whether captured or not. Cap1 days at double the salary plus
    ''' Cap2 gives Total, and half of it is exempt up to a cap that depends on Cap1.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements Procnasa.v5.I_FORMULARIO.p_17_FESTIVOTRABAJADO_
        Try
            With mCONCEPTOS
                Dim Sal_Minimo As Double
                Dim PER As CLS_PERIODO
                Dim TRA As CLS_TRABAJADORc
                PER = mPERIODO
                TRA = mTRABAJADOR
                Sal_Minimo = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("17").Total = ((.Item("17").Cap1 * TRA.SueldoDiario) * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                '___considerando factores 1 y 2 para exentos ---
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > Sal_Minimo * 5 Then
                        .Item("17").Exento = Sal_Minimo * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > Sal_Minimo * 10 Then
                        .Item("17").Exento = Sal_Minimo * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If


                '-----------------------------------------------------------
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & exp.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same calculation as p_17_FESTIVOTRABAJADO_ for rest days worked, storing the exemption in
    ''' EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements Procnasa.v5.I_FORMULARIO.p_18_DESCANSOTRABAJADO_
        Try
            With mCONCEPTOS
                Dim Sal_Minimo As Double
                Dim PER As CLS_PERIODO
                Dim TRA As CLS_TRABAJADORc
                PER = mPERIODO
                TRA = mTRABAJADOR
                Sal_Minimo = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("18").Total = ((.Item("18").Cap1 * TRA.SueldoDiario) * 2) + .Item("18").Cap2

                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0

                ' Below 2 days the exemption is capped at five times the base; from 2 days on the
                ' cap is ten times the base. Up to the cap, half the total is exempt.
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > Sal_Minimo * 5 Then
                        .Item("18").Exento = Sal_Minimo * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > Sal_Minimo * 10 Then
                        .Item("18").Exento = Sal_Minimo * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If


                '
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs when either count is non-zero or the concept is captured. Cap2 takes priority over
    ''' Cap1, and only the Cap1 path checks the exclusion rules.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements Procnasa.v5.I_FORMULARIO.p_19_PRIMA_DOMINICAL_
        Try
            Dim PER As CLS_PERIODO
            Dim TRA As CLS_TRABAJADORc
            Dim Sal_Minimo As Double
            PER = mPERIODO
            TRA = mTRABAJADOR

            With mCONCEPTOS

                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    '0.25 diario
                    If .Item("19").Cap2 <> 0 Then
                        ' Total is days times salary times the Sunday premium rate. The exemption
                        ' is at most the base times the same day count; the UMA choice here comes
                        ' from the Exento_UMA flag.
                        .Item("19").Total = .Item("19").Cap2 * TRA.SueldoDiario * gPARAMS02.PrimaDominical
                        Sal_Minimo = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (Sal_Minimo * .Item("19").Cap2) Then
                            .Item("EX19").Total = Sal_Minimo * .Item("19").Cap2
                            .Item("19").Exento = Sal_Minimo * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else
                        If .Item("19").Cap1 <> 0 Then
                            ' ***VALIDACIONES PARA PRIMA DOMINICAL*********
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRA.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRA.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRA.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                            ' Workers whose rest day 1 or 2 is DOMINGO get no Sunday premium.
                            If TRA.Descanso1.Trim = "DOMINGO" Or TRA.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
                            '********************************************************************
                            .Item("19").Total = .Item("19").Cap1 * TRA.SueldoDiario * gPARAMS02.PrimaDominical
                            Sal_Minimo = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: salary 400, rate 0.25 and Cap1 2 give Total 200. With base
                            ' 100 the limit is 200, so the whole 200 is exempt. EX19 is assigned,
                            ' not added.
                            If .Item("19").Total > (Sal_Minimo * .Item("19").Cap1) Then
                                .Item("EX19").Total = Sal_Minimo * .Item("19").Cap1
                                .Item("19").Exento = Sal_Minimo * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End If
            End With
        Catch exp As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & exp.Message)
        End Try
    End Function

#End Region

End Class
