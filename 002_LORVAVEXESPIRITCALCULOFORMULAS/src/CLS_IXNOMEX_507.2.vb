' Computes payroll concepts for one worker and period, each p_ function reading captured inputs
' (Capturado, Cap1, Cap2, Cap3) from a concept collection keyed by code and writing Total, Exento
' and Gravado back to the same item. Most taxable amounts are also added to the running PGR1
' total, and exempt amounts go into shared accumulator concepts such as EX10, EXEN, EX17, EX18 and
' EX19. Exempt limits scale a daily base that is either gPARAMS02.UMA_Diario or
' gPARAMS02.SalarioMinimoDf, chosen per concept. p_10C_HORAS_EXTRAS_FIJAS_ reads the Exento of
' concepts 10, 17 and 18, so those must be computed earlier in the same run for its cap to apply.
' The two private helpers return the same exempt and taxable split as an array instead of writing
' to the collection. Every routine catches its own exceptions and shows them in a MessageBox
' instead of rethrowing.
Imports System.Windows.Forms

Partial Public Class CLS_IXNOMEX_507 : Implements I_FORMULARIO

#Region "SUBRUTINAS"
    ''' <summary>
    ''' Returns a five-slot array for rest-day pay: 0 = total, 1 = exempt part, 2 = taxable part, 3
    ''' = exempt amount accumulated including AcumEx. The exempt limit is five daily bases times
    ''' nExentos. When Dias is zero or negative the array comes back all zeros. If an exception is
    ''' caught, the function ends without a Return, so the caller receives Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim SalarioE As Double, MontoE As Double
        Dim Rtn(4) As Double

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            ' Non-positive day counts skip every calculation, leaving all slots at their default
            ' of zero.
            If Dias > 0 Then
                ' pago por descanso = pago de septimo
                ' MontoAnterior     = variable solo para poder ejecutar la funcion

                SalarioE = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Example: with a base of 100 and nExentos = 1, MontoE = 500.
                MontoE = SalarioE * 5 * nExentos

                ' Rest-day work is paid at double the daily salary. For example, SueldoDiario 300
                ' and Dias 1 give 600.
                Rtn(0) = TRABAJADOR.SueldoDiario * 2 * Dias

                '(((@TODOS)))
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ' At or below the minimum wage the whole amount is exempt and slot 2 stays
                    ' zero. This compares against SalarioMinimoDf even when the exempt base is
                    ' UMA.
                    Rtn(1) = Rtn(0)
                    Rtn(3) = Rtn(0)
                Else
                    ' Above the minimum wage, half the pay is exempt up to MontoE. With 600 and
                    ' MontoE 500, the half (300) fits, so the split is 300 exempt and 300 taxable.
                    If Rtn(0) / 2 <= MontoE Then
                        Rtn(1) = Rtn(0) / 2
                        Rtn(2) = Rtn(0) / 2
                        Rtn(3) = Rtn(0) / 2
                    Else
                        Rtn(1) = MontoE
                        Rtn(2) = Rtn(0) - MontoE
                        Rtn(3) = MontoE
                    End If
                End If


                '(((@TODOS)))
                ' para todos los conceptos - ACUMULADO GRAVADO
                If AcumEx + Rtn(3) > MontoE Then
                    ' Caps the period's exempt amount so that AcumEx plus this payment never
                    ' passes MontoE. For example, with AcumEx 300 and 300 new exempt, 600 > 500,
                    ' so slot 1 becomes 200 and slot 3 becomes 500. Slot 2 is left as computed
                    ' above.
                    Rtn(1) = MontoE - AcumEx : If Rtn(1) < 0 Then Rtn(1) = 0
                    Rtn(3) = MontoE
                Else
                    Rtn(3) = AcumEx + Rtn(3)
                End If
            End If

            Return Rtn

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_ for holiday pay. The difference is that the nExentos argument is
    ''' replaced by Dias rounded up, so each started day adds one unit of the exempt limit.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim SalarioE As Double, MontoE As Double
        Dim Rtn(4) As Double

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            If Dias > 0 Then
                ' pago festivo = pago de septimo
                ' MontoAnterior  variable solo para poder ejecutar la funcion

                SalarioE = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to a whole number: 2.5 gives 3 and 2 stays 2. The Decimal
                ' conversion is used only to take the integer part.
                nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                ' Example: base 100 and Dias 2.5 give nExentos 3, so MontoE = 1500.
                MontoE = SalarioE * 5 * nExentos

                Rtn(0) = TRABAJADOR.SueldoDiario * 2 * Dias

                '(((@TODOS)))
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Rtn(1) = Rtn(0)
                    Rtn(3) = Rtn(0)
                Else
                    If Rtn(0) / 2 <= MontoE Then
                        Rtn(1) = Rtn(0) / 2
                        Rtn(2) = Rtn(0) / 2
                        Rtn(3) = Rtn(0) / 2
                    Else
                        Rtn(1) = MontoE
                        Rtn(2) = Rtn(0) - MontoE
                        Rtn(3) = MontoE
                    End If
                End If

                '(((@TODOS)))
                ' para todos los conceptos - ACUMULADO GRAVADO
                If AcumEx + Rtn(3) > MontoE Then
                    ' The same accumulated cap as in SUB_DESCANSO_. The exempt part shrinks to
                    ' whatever room is left under MontoE, never below zero.
                    Rtn(1) = MontoE - AcumEx : If Rtn(1) < 0 Then Rtn(1) = 0
                    Rtn(3) = MontoE
                Else
                    Rtn(3) = AcumEx + Rtn(3)
                End If
            End If

            Return Rtn

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNSION HORAS DOBLES"
    ''' <summary>
    ''' A captured Cap1 replaces the total. The whole total is then taxable and is added to PGR1. An
    ''' uncaptured item keeps its existing Total.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' PGR1 is a running sum, so calling this twice in one run adds the amount twice.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Pago de horas extras dobles"
    ''' <summary>
    ''' Prices captured fixed overtime hours (Cap1) at double the hourly rate, derived as
    ''' SueldoDiario / 7. It then splits the result into exempt and taxable parts and adds the
    ''' exempt part to the EX10 and EXEN accumulators. The total is not added to PGR1 here.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' PARAMETROS GLOBALES GENERALES (LISTOS)
            With mPERIODO
            End With

            Dim TRABAJADOR As CLS_TRABAJADORc

            With mCONCEPTOS

                ' PARAMETROS LOCALES (LISTOS)
                TRABAJADOR = mTRABAJADOR

                ' Nothing is recalculated unless the item is captured. Otherwise Total, Exento and
                ' Gravado keep their previous values.
                If .Item("10C").Capturado = True Then
                    '************************************************************************
                    '********  DECLARACION DE SALARIO MINIMO PARA HORAS EXTRAS GRAVADAS *****
                    '************************************************************************

                    'Traemos el salario a la variable y que ademas solo me muestre el parametro que traemos
                    Dim SalarioE As Double = IIf(mCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exempt limit is five daily bases. For example, a base of 100 gives 500.
                    Dim MONTO_E As Double = SalarioE * 5
                    Dim TotExe As Double
                    '************************************************************************
                    '************************************************************************

                    .Item("10C").Total = (.Item("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7)) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    If .Item("10C").Total <> 0 Then
                        ' When the daily salary is at or below the chosen base (UMA or minimum
                        ' wage), the whole payment is exempt. The combined-exemption check below
                        ' is skipped in that case.
                        If TRABAJADOR.SueldoDiario <= SalarioE Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else

                            ' Half the payment is exempt up to MONTO_E. For example, a total of
                            ' 300 gives 150 exempt and 150 taxable, while a total of 1200 gives
                            ' 500 exempt and 700 taxable.
                            If .Item("10C").Total / 2 <= MONTO_E Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = MONTO_E
                                .Item("10C").Gravado = .Item("10C").Total - MONTO_E
                            End If
                            '******************************************************************************************************
                            TotExe = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                            ' If concepts 10, 17 and 18 already use more than MONTO_E of
                            ' exemption, this payment becomes fully taxable. This only works if
                            ' those three were calculated before this call.
                            If TotExe > MONTO_E Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If


                        End If

                        ' Both accumulators are added to rather than overwritten, so they must
                        ' start from a reset value each run.
                        .Item("EX10").Total = .Item("EX10").Total + .Item("10C").Exento
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCIONES 12 A 19"
    ''' <summary>
    ''' A captured Cap1 becomes the total. The whole amount is taxable and is added to PGR1.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc

            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1

                ' Accumulates into PGR1 even when the item is not captured, using whatever Total
                ' it already holds.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 13 only for company keys 001 to 005; for any other company, Total is zeroed
    ''' and nothing else changes. A nonzero captured Cap1 is used as is. Otherwise, when not
    ''' captured or when Cap3 = 1, an amount is derived from days worked, provided the worker's row
    ''' in gdtDATOsEXTRAS has COMP_EJECUTIVA set. The result is always fully taxable and is not
    ''' added to PGR1.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' PARAMETROS GLOBALES GENERALES (LISTOS)
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim COMPENSACION As CLS_COLLECTION_CONCEPTOS
        ' PARAMETROS LOCALES (POR LLENAR)
        Dim SalarioE As Double, MONTO_ANUAL_POR_A As Double
        Dim DIAS_MES As Integer
        Dim DIAS_TRABAJADOS As Double
        Dim MONTO_EJECUTIVO As Double, PorcentajeMesAcum As Double

        '---------------------------------------------
        ' 1.- TODOS LOS PARAMETROS DEBEN ESTAR POR LLENAR
        '---------------------------------------------

        Dim MonthFallasPrima As Double = 0
        Dim RetardosMontoPrima As Double = 0
        'Retorno Retardos antes de la consulta
        Dim RETARDOS As Boolean = False


        Try

            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            COMPENSACION = mCONCEPTOS


            ' The base for the cap is UMA when the concept's AplicaUma is "SI", and the minimum
            ' wage otherwise.
            SalarioE = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            DIAS_MES = PERIODO.Dias
            MONTO_EJECUTIVO = 0
            ' Total starts at zero, so every early exit below leaves the concept with no amount.
            mCONCEPTOS.Item("13").Total = MONTO_EJECUTIVO

            ' Company keys are compared after trimming, so padded values still match.
            If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "002" Or TRABAJADOR.ClaveCompania.Trim = "003" Or TRABAJADOR.ClaveCompania.Trim = "004" Or TRABAJADOR.ClaveCompania.Trim = "005" Then

                ' Precedence: Cap1 wins; otherwise Cap3 = 1 triggers the calculation; otherwise
                ' the amount is zero. An uncaptured concept always goes to the calculation.
                If mCONCEPTOS.Item("13").Capturado Then

                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        MONTO_EJECUTIVO = mCONCEPTOS.Item("13").Total
                    ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                        RETARDOS = True
                    Else
                        MONTO_EJECUTIVO = 0
                        mCONCEPTOS.Item("13").Total = MONTO_EJECUTIVO
                    End If

                Else
                    RETARDOS = True
                End If

                If RETARDOS Then

                    Dim VARIOS_DATOS As DataRow()

                    ' Single quotes in the worker key are doubled so the value stays a valid
                    ' string literal in the DataTable.Select filter.
                    VARIOS_DATOS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                    Dim AplicaCompEjec As Boolean = False

                    ' Only the first matching row is read. A missing row or a DBNull column counts
                    ' as not applicable.
                    If VARIOS_DATOS.Length > 0 Then AplicaCompEjec = IIf(Not IsDBNull(VARIOS_DATOS(0).Item("COMP_EJECUTIVA")), VARIOS_DATOS(0).Item("COMP_EJECUTIVA"), False)


                    If AplicaCompEjec Then

                        ' Departamentos y puestos parametrizados sin compensacion
                        If InStr(gPARAMS02.NoPagaFondoDepto, TRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                        ' This check and the department check above it use plain substring
                        ' matching without delimiters, so a key contained inside a longer listed
                        ' key also matches. The early exit also skips the Exento and Gravado
                        ' assignments at the end.
                        If InStr(gPARAMS02.NoPagaFondoPuesto, TRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function

                        '--------------------------------------------------
                        ' 4.- CONSTRUIR LAS SENTENCIAS PARA OBTENER CADA PARAMETRO
                        '--------------------------------------------------

                        DIAS_TRABAJADOS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                        ' Days counted = DVIG + (DVAC + DIASC + DPEND) − DAUS + DIASO, floored at
                        ' zero. The sum assigned just above is replaced by this formula.
                        MonthFallasPrima = ((mCONCEPTOS.Item("DVAC").Total) + (mCONCEPTOS.Item("DIASC").Total) + (mCONCEPTOS.Item("DPEND").Total))
                        RetardosMontoPrima = mCONCEPTOS.Item("DAUS").Total
                        DIAS_TRABAJADOS = mCONCEPTOS.Item("DVIG").Total + MonthFallasPrima - RetardosMontoPrima
                        'Descuento por Pendientes por capturar
                        DIAS_TRABAJADOS += mCONCEPTOS.Item("DIASO").Total
                        ' A negative count is clamped to zero so that absences never produce a
                        ' negative amount.
                        If DIAS_TRABAJADOS <= 0 Then DIAS_TRABAJADOS = 0.00

                        PorcentajeMesAcum = 0.13

                        ' The expression reduces to SalarioE × 1.3 × days. For example, a base of
                        ' 100 and 15 days give a cap of 1950.
                        MONTO_ANUAL_POR_A = SalarioE * 10 * 30 * 0.13 / 30 * DIAS_TRABAJADOS
                        ' Example: SueldoDiario 1500 over 15 days gives 1500 × 0.13 × 15 = 2925,
                        ' which the next line caps at 1950.
                        MONTO_EJECUTIVO = TRABAJADOR.SueldoDiario * 0.13 * DIAS_TRABAJADOS

                        If MONTO_EJECUTIVO > MONTO_ANUAL_POR_A Then MONTO_EJECUTIVO = MONTO_ANUAL_POR_A

                        ' Cap2 keeps the derived amount next to the Total.
                        mCONCEPTOS.Item("13").Cap2 = MONTO_EJECUTIVO
                        mCONCEPTOS.Item("13").Total = MONTO_EJECUTIVO

                    End If
                End If
                ' Reached on every path for the listed companies except the early exits. When a
                ' captured Cap1 was used, MONTO_EJECUTIVO equals that Total.
                mCONCEPTOS.Item("13").Exento = 0
                mCONCEPTOS.Item("13").Gravado = MONTO_EJECUTIVO

            End If

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the total. It is entirely taxable and is added to PGR1, the same
    ''' pattern as concept 12.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Like concept 12, except that it keys on a nonzero Cap1 rather than on Capturado.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc

            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                ' When Cap1 is zero the existing Total is kept and still added to PGR1.
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("14").Total

                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays Cap1 double shifts at twice the daily salary, adds the fixed amount Cap2, and treats
    ''' the whole sum as taxable in PGR1.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                If .Item("15").Capturado Then

                    ' A captured item with Cap1 = 0 gets a total of zero before Cap2 is added.
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1) * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' The uncaptured branch uses the same formula, so it also yields zero when
                    ' Cap1 is zero.
                    .Item("15").Total = (.Item("15").Cap1) * (mTRABAJADOR.SueldoDiario * 2) '  Le quitė que acumulara, pues en las cantidades capturadas se capturan todos los turnos dobles
                End If
                ' Example: Cap1 2, SueldoDiario 400 and Cap2 100 give 2 × 800 + 100 = 1700.
                .Item("15").Total = .Item("15").Total + .Item("15").Cap2
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fully exempt and not added to PGR1. When captured, Cap1 is treated as days at the daily
    ''' salary; if Cap1 is zero, Cap2 is used as a direct amount.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc

            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                ' An uncaptured item keeps its previous Total, which is then marked exempt.
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * (TRABAJADOR.SueldoDiario)
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                ' The whole amount is exempt, so it contributes nothing to Gravado.
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is Cap1 (when captured) plus Cap2. It is fully taxable and is added to PGR1.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc

            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                ' Cap2 is added on top of the current Total, so an uncaptured item called twice
                ' would add Cap2 twice.
                .Item("16A").Total = .Item("16A").Total + .Item("16A").Cap2
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same captured-plus-Cap2 pattern as concept 16A: fully taxable and added to PGR1.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc

            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total = .Item("16B").Total + .Item("16B").Cap2
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-plus-Cap2 pattern: the whole amount is taxable and is added to PGR1.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc

            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total = .Item("17B").Total + .Item("17B").Cap2
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays Cap1 worked holidays at double the daily salary plus Cap2. Half the total is exempt,
    ''' with a cap of five daily bases for fewer than two days and ten daily bases otherwise. The
    ''' exempt amount is also written to EX17.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim COMPENSACION As CLS_COLLECTION_CONCEPTOS
            Dim SalarioE As Double
            TRABAJADOR = mTRABAJADOR
            COMPENSACION = mCONCEPTOS
            PERIODO = mPERIODO
            SalarioE = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Example: Cap1 1, SueldoDiario 400 and Cap2 0 give 800. Cap1 3 would give 2400.
            mCONCEPTOS.Item("17").Total = (mCONCEPTOS.Item("17").Cap1 * (TRABAJADOR.SueldoDiario * 2)) + mCONCEPTOS.Item("17").Cap2
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("17").Total

            mCONCEPTOS.Item("17").Exento = 0


            ' Fractional days below 2 use the five-base cap. For example, a total of 800 has a
            ' half of 400 ≤ 500, so 400 is exempt. With 2400, the half is 1200 > 1000, so 1000 is
            ' exempt and 1400 is taxable.
            If mCONCEPTOS.Item("17").Cap1 < 2 Then
                If (mCONCEPTOS.Item("17").Total / 2) > (SalarioE * 5) Then
                    mCONCEPTOS.Item("17").Exento = SalarioE * 5
                Else
                    mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                End If

            Else
                If (mCONCEPTOS.Item("17").Total / 2) > (SalarioE * 10) Then
                    mCONCEPTOS.Item("17").Exento = SalarioE * 10
                Else
                    mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                End If

            End If

            ' EX17 is overwritten rather than accumulated, unlike EX10 and EXEN.
            mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("17").Exento

            mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Identical rules to concept 17, applied to concept 18, with the exempt amount written to
    ''' EX18.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim COMPENSACION As CLS_COLLECTION_CONCEPTOS
            Dim SalarioE As Double
            TRABAJADOR = mTRABAJADOR
            COMPENSACION = mCONCEPTOS
            PERIODO = mPERIODO
            SalarioE = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mCONCEPTOS.Item("18").Total = (mCONCEPTOS.Item("18").Cap1 * (TRABAJADOR.SueldoDiario * 2)) + mCONCEPTOS.Item("18").Cap2
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("18").Total

            mCONCEPTOS.Item("18").Exento = 0


            ' The cap is five bases for fewer than two days and ten bases from two days on, always
            ' applied to half the total.
            If mCONCEPTOS.Item("18").Cap1 < 2 Then
                If (mCONCEPTOS.Item("18").Total / 2) > (SalarioE * 5) Then
                    mCONCEPTOS.Item("18").Exento = SalarioE * 5
                Else
                    mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total / 2
                End If

            Else
                If (mCONCEPTOS.Item("18").Total / 2) > (SalarioE * 10) Then
                    mCONCEPTOS.Item("18").Exento = SalarioE * 10
                Else
                    mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total / 2
                End If

            End If

            ' Overwrites EX18 with this concept's exempt amount. p_10C_HORAS_EXTRAS_FIJAS_ later
            ' reads this value.
            mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("18").Exento

            mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium as days × daily salary × gPARAMS02.PrimaDominical. Days come
    ''' from Cap2 when it is nonzero, without exclusion checks, or otherwise from Cap1 after the
    ''' exclusion checks. The exempt amount is capped at one daily base per day and mirrored into
    ''' EX19.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            'Traemos los trabajadores
            Dim TRABAJADOR As CLS_TRABAJADORc

            'Traemos los periodos con la variable periodo
            Dim PERIODO As CLS_PERIODO

            'traemos todos los conceptos con la variable conceptos

            Dim CONCEPTO As CLS_COLLECTION_CONCEPTOS


            'igualamos los trabajaodres a la variables
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTO = mCONCEPTOS

            With mCONCEPTOS.Item("19")
                ' Captured items with both Cap1 and Cap2 at zero pass this test but change nothing
                ' below.
                If .Cap1 <> 0 Or .Cap2 <> 0 Or .Capturado Then

                    ' Cap2 takes precedence and bypasses the worker-type, department, position and
                    ' rest-day exclusions.
                    If .Cap2 <> 0 Then

                        .Total = .Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim SalarioE As Double = IIf(.Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Example: Cap2 2, SueldoDiario 500 and PrimaDominical 0.25 give 250. The
                        ' cap with a base of 100 is 200, so 200 is exempt and 50 is taxable.
                        If .Total > (SalarioE * .Cap2) Then
                            CONCEPTO.Item("EX19").Total = SalarioE * .Cap2
                            .Exento = SalarioE * .Cap2
                            .Gravado = .Total - .Exento
                        Else
                            CONCEPTO.Item("EX19").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        End If

                    Else

                        ' Cap1 is only used when Cap2 is zero.
                        If .Cap1 <> 0 Then

                            ' Keys are wrapped in commas so that only whole list entries match,
                            ' which means the parameter lists must have commas at both ends. An
                            ' excluded worker gets Capturado cleared and keeps the previous Total,
                            ' Exento and Gravado.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim & ",") Then
                                .Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Capturado = False
                                Exit Function
                            End If

                            ' Workers whose first or second rest day is Sunday receive no premium
                            ' through Cap1.
                            If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Capturado = False
                                Exit Function
                            End If

                            ' Same formula as the Cap2 branch, using Cap1 as the day count.
                            .Total = .Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim SalarioE As Double = IIf(.Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' The exempt amount is the smaller of the total and one daily base per
                            ' Sunday. EX19 is overwritten with that value.
                            If .Total > (SalarioE * .Cap1) Then
                                CONCEPTO.Item("EX19").Total = SalarioE * .Cap1
                                .Exento = SalarioE * .Cap1
                                .Gravado = .Total - .Exento

                            Else
                                CONCEPTO.Item("EX19").Total = .Total
                                .Exento = .Total
                                .Gravado = .Total - .Exento
                            End If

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
