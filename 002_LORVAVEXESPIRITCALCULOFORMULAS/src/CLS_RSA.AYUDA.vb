' Computes payroll earnings concepts for one worker and period by reading capture values (Cap1,
' Cap2, Cap3, Capturado) from a concept collection keyed by strings, then writing back each
' concept's Total, Exento and Gravado. Each method also adds its non-exempt part into one of the
' accumulator concepts PGR1, PGR2 or PGR3. p_21's proportional and aniversario variants post their
' exempt part to EX21 and EXEN, and p_30 posts to EX30. The collection is the state that every
' method shares, and each method expects the keys it reads to exist. Order matters: p_20 and p_20A
' must run before the proportional premium, which reads their totals, and DNOM must be filled
' before p_23. Errors are caught inside each method and shown in a message box, so the collection
' is left as far as the method got.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Data
Imports LORVAVEX.ESPIRIT.ESPIRIT_LOGIC

Partial Public Class CLS_RSA
    Implements I_FORMULARIO


#Region " PERCEPCIONES "

    ''' <summary>
    ''' The first nonzero capture field wins, and it is multiplied by the daily wage: Cap1 = 3 with
    ''' SueldoDiario = 500 gives Total 1500. Only the Cap1 branch copies the days into DVAC.Cap1.
    ''' With nothing captured, the days held in DVAC.Total drive the amount and are written back to
    ''' 20.Cap1, which the proportional premium later sums. If every field is zero, Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' The whole amount is treated as non-exempt. It is added to PGR1 and Exento is
                    ' forced to 0, so Gravado equals Total.
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            ' Any failure is reported to the user and swallowed. Values already written in this
            ' call stay in place, and the function returns normally.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Here the Capturado flag decides the source. When captured, only Cap1 counts, and a zero Cap1
    ''' sets Total to 0 instead of keeping it. When not captured, the DVAC.Total days times the
    ''' daily wage are used, and the days are copied to Cap1. Both captured branches overwrite
    ''' DVAC.Cap1 with 20A.Cap1, so running this after p_20 replaces whatever p_20 stored there.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If

                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the concept is captured, the amount is Cap1 days times the daily wage times 0.25, and
    ''' Exento, Gravado, PGR1 and EXEN are not touched here. Otherwise gPARAMS02.TipoPrimaVacacional
    ''' selects a variant. Any value other than P, A or C leaves the concept unchanged. The nested
    ''' With blocks have no effect, since every member access inside them is fully qualified.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If mCONCEPTOS.Item("21").Capturado Then
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * 0.25
                            Else
                                'TIPO PRIMA VACACIONAL
                                'A=ANIVERSARIO
                                'C=CAPTURADA
                                'P=PROPORCIONAL
                                If (gPARAMS02.TipoPrimaVacacional = "P") Then
                                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    '    --El tratamiento es el mismo que el Subsidio para el Empleo
                                    '    La suma de las percepciones (deducibles y exentas)
                                    '    debe calcularse hasta el mes inmediato anterior a 
                                    '    la fecha de pago del siguiente finiquito.
                                ElseIf (gPARAMS02.TipoPrimaVacacional = "A") Then

                                    '--Se calcula conforme al Derecho de Vacaciones,
                                    '  el Total de Vacaciones se obtiene del Calculo de Vacaciones
                                    '  calculado hasta el mes inmediato anterior.
                                    '  El PORCENTAJE DEL PRIMA VACACIONAL ESTÁ DEFINIDO EN LA
                                    '  TABLA DE ANTIGUEDAD
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                ElseIf (gPARAMS02.TipoPrimaVacacional = "C") Then
                                    'ELEMENTO CAPTURADO
                                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The amount is derived from the totals already in 20 and 20A, so both must be computed first.
    ''' Captured input takes the first nonzero of three fields: Cap1 (days times wage times 0.25),
    ''' Cap2 (a fixed amount) or Cap3 (a percentage of the two vacation totals). If all three are
    ''' zero, the total is 0. When not captured, the premium is a quarter of 20 plus 20A, so 1500 +
    ''' 500 gives 500, and the combined days go to Cap1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' The exempt ceiling is fifteen times the value returned by
                        ' GetSalarioMinimo_. A value of 100 gives 1500.
                        Dim SALARIO_MINIMO_15 As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)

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
                            .Item("21").Cap1 = (.Item("20").Cap1 + .Item("20A").Cap1)
                        End If

                        'DETERMINAR EXENTO
                        If Not mCONCEPTOSANUALES Is Nothing Then

                            With mCONCEPTOSANUALES.Item("EX21")
                                Dim PRIMA_MAXIMA As Double
                                ' In the period flagged as the start of the year, the full ceiling
                                ' is available. Later periods subtract what EX21 has already
                                ' accumulated for the year, so 1500 - 1200 leaves 300. A negative
                                ' remainder is clamped to 0, which keeps the exempt part from
                                ' going below zero.
                                If mPERIODO.IsAnioInicio Then
                                    PRIMA_MAXIMA = SALARIO_MINIMO_15
                                Else
                                    PRIMA_MAXIMA = SALARIO_MINIMO_15 - .AcumuladoAnual
                                End If
                                If PRIMA_MAXIMA < 0 Then PRIMA_MAXIMA = 0

                                ' A premium strictly below the remaining ceiling is fully exempt
                                ' and adds nothing to PGR1. Otherwise only the ceiling is exempt
                                ' and the rest goes to PGR1. Continuing the example, a premium of
                                ' 500 against 300 gives EX21 = 300, PGR1 += 200 and Gravado 200. A
                                ' premium equal to the ceiling takes the else branch and adds 0 to
                                ' PGR1.
                                If PRIMA_MAXIMA > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                Else
                                    mCONCEPTOS.Item("EX21").Total = PRIMA_MAXIMA
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - PRIMA_MAXIMA)
                                    mCONCEPTOS.Item("21").Exento = PRIMA_MAXIMA
                                End If

                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                            End With
                        Else
                            ' Without annual figures, the full fifteen-fold ceiling applies and
                            ' nothing is deducted for earlier payments in the year. A total at or
                            ' below the ceiling is wholly exempt, and so are zero and negative
                            ' totals.
                            If .Item("21").Total > SALARIO_MINIMO_15 And .Item("21").Total > 0 Then
                                .Item("EX21").Total = SALARIO_MINIMO_15
                                .Item("PGR1").Total += (.Item("21").Total - SALARIO_MINIMO_15)
                                .Item("21").Exento = SALARIO_MINIMO_15
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If


                        End If
                        'fin exento anual

                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The premium is paid in the period that contains the worker's anniversary. Its days and
    ''' percentage come from the dbTIPOSINTEGRACION rows for the worker's TipoTrabajador. The exempt
    ''' split then follows the same ceiling rules as the proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS


                        Dim months As Double

                        Dim DIAS_VACACIONES As Integer = 0
                        Dim PORCENTAJE_PRIMA As Integer = 0


                        Dim SALARIO_MINIMO_15 As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)

                        ' Comparing a DateTime with Nothing tests for the default date value, so
                        ' an unset FechaIngreso falls back to FechaAlta. IIf evaluates both
                        ' arguments before it chooses one.
                        Dim FECHA_BASE As DateTime = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)


                        ' The premium is computed only when the period starts after the base date
                        ' and the anniversary falls within the period. The anniversary is built
                        ' from the base day and month plus the year of the system clock, not the
                        ' period's year. Outside that window 21 keeps whatever it held, and 267
                        ' still adds the current EX21 total to EXEN.
                        If FECHA_BASE < mPERIODO.FechaInicial And (mPERIODO.FechaInicial <= New Date(Now.Year, FECHA_BASE.Month, FECHA_BASE.Day)) And (mPERIODO.FechaFinal >= New Date(Now.Year, FECHA_BASE.Month, FECHA_BASE.Day)) Then


                            'calcula meses laborados
                            months = DateDiff(DateInterval.Day, FECHA_BASE, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            ' The value counts whole 365-day spans from the base date to two
                            ' months before the period start, then adds one. For example, 800 days
                            ' gives 2.19, which truncates to 2 and is stored as 3. This number is
                            ' matched against the antiguedad column.
                            months = Decimal.Truncate(months)
                            months += 1
                            'Selecciona en tabla de antiguedades 
                            'los dias de vacaciones y el porcentaje de prima
                            Dim RW_ANT() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & months & "'")
                            ' Only the first matching row is read. If no row matches, the days and
                            ' percentage both stay 0, so the premium computes as 0.
                            If RW_ANT.Length > 0 Then
                                'ENCONTRO DIAS DE VACACIONES Y PORCENTAJE
                                DIAS_VACACIONES = RW_ANT(0).Item("dias_vacaciones")
                                ' PORCENTAJE_PRIMA is an Integer, but dividing it by 100 with /
                                ' yields a fraction. For example, 12 days at 500 with 25 gives 12
                                ' × 500 × 0.25 = 1500.
                                PORCENTAJE_PRIMA = RW_ANT(0).Item("porcentaje_prima")
                            End If
                            'termina meses laborados


                            'calcula el total de prima vacacional
                            .Item("21").Total = (DIAS_VACACIONES * mTRABAJADOR.SueldoDiario) * (PORCENTAJE_PRIMA / 100)
                            'guarda el total de dias de vacaciones
                            .Item("21").Cap1 = DIAS_VACACIONES

                            'DETERMINAR EXENTO
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                With mCONCEPTOSANUALES.Item("EX21")
                                    Dim PRIMA_MAXIMA As Double
                                    If mPERIODO.IsAnioInicio Then
                                        PRIMA_MAXIMA = SALARIO_MINIMO_15
                                    Else
                                        PRIMA_MAXIMA = SALARIO_MINIMO_15 - .AcumuladoAnual
                                    End If
                                    If PRIMA_MAXIMA < 0 Then PRIMA_MAXIMA = 0

                                    If PRIMA_MAXIMA > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = PRIMA_MAXIMA
                                        mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - PRIMA_MAXIMA)
                                        mCONCEPTOS.Item("21").Exento = PRIMA_MAXIMA
                                    End If

                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End With
                            Else
                                If .Item("21").Total > SALARIO_MINIMO_15 And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = SALARIO_MINIMO_15
                                    .Item("PGR1").Total += (.Item("21").Total - SALARIO_MINIMO_15)
                                    .Item("21").Exento = SALARIO_MINIMO_15
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                        End If

                        'fin exento anual
                        .Item("EXEN").Total += .Item("EX21").Total 'EXENTO ACUMULADO
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only captured values count. Cap1 (days) and Cap2 (percentage) must both be nonzero; 10 days
    ''' at 400 with 25 gives 1000. Failing that, a nonzero Cap3 is taken as the amount. If neither
    ''' applies, or the concept is not captured, Total keeps its earlier value. Unlike the other two
    ''' variants, the whole amount goes to PGR1 with no exempt part, and nothing is posted to EX21
    ''' or EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("21").Capturado Then

                            If (.Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0) Then
                                .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (.Item("21").Cap2 / 100)
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If

                        .Item("PGR1").Total += .Item("21").Total

                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is used directly as the amount. When not captured, the existing Total is
    ''' kept and is still added to PGR1 as fully non-exempt.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If

                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 is taken as the amount as is, without scaling by
    ''' the wage. If all three are zero, Total is left as it was, and that value is what gets added
    ''' to PGR1. Exento is always 0.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a direct amount. Cap2 is a 30-day figure prorated by the days in DNOM.Total, so 3000
    ''' over 15 days gives 1500, which means DNOM must be filled before this runs. Cap3 is ignored,
    ''' and if Cap1 and Cap2 are both zero, Total is kept.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = (.Item("23").Cap2 / 30) * .Item("DNOM").Total
                End If

                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero selection as p_22, and the result goes entirely to PGR1 with no
    ''' exempt part.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total += .Item("24").Total

                .Item("24").Exento = 0

                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero rule. If all fields are zero, the prior Total is what reaches
    ''' PGR1 and Gravado.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If

                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern: the first nonzero capture becomes the amount, and all of it counts as
    ''' non-exempt in PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern again. Cap1 outranks Cap2, which outranks Cap3, so a value in a lower
    ''' field is ignored whenever a higher one is set.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This method is Overridable, so a derived class may replace the calculation. When captured,
    ''' Cap1 days are multiplied by the wage, otherwise Cap2 is used as an amount, otherwise the
    ''' result is 0. When not captured, Cap1 is still read as days, so 15 × 400 gives 6000.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = (mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = (mCONCEPTOS("30").Cap2)
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                'DIA ANUAL
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'DETERMINA EXENTO ANUAL
            Dim SUMA As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30


            ' The exempt ceiling is 30 times GetSalarioMinimo_, minus what EX30 has accumulated in
            ' the year, floored at 0. mANUALES has to be supplied, because this method has no
            ' branch for Nothing. A value of 100 gives 3000, and subtracting 1000 already
            ' accumulated leaves 2000.
            SUMA -= mANUALES("EX30").AcumuladoAnual
            SUMA = IIf(SUMA < 0, 0, SUMA)

            ' An amount above the ceiling is exempt only up to the ceiling, and the excess goes to
            ' PGR2. For example, 6000 against 2000 gives EX30 = 2000, PGR2 += 4000 and Gravado
            ' 4000. Otherwise the whole amount is exempt and PGR2 gains 0.
            If mCONCEPTOS("30").Total > SUMA Then
                mCONCEPTOS("EX30").Total = SUMA
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)

                mCONCEPTOS("30").Exento = SUMA

            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
            End If

            mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is always Cap1 plus Cap2, whatever Capturado says. The exempt ceiling is fifteen times
    ''' GetSalarioMinimo_, with nothing subtracted for earlier payments in the year. The excess over
    ''' the ceiling goes to PGR3, so 2500 against 1500 adds 1000.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        .Item("31").Total = .Item("31").Cap1 + .Item("31").Cap2


                        Dim SUMA As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)


                        If .Item("31").Total > SUMA Then
                            .Item("EX31").Total = SUMA
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)


                            .Item("31").Exento = SUMA
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)

                            .Item("31").Exento = .Item("31").Total
                        End If

                        .Item("31").Gravado = .Item("31").Total - .Item("31").Exento


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap3 is used directly as the amount if it is nonzero; otherwise the amount is
    ''' Cap1 times Cap2, so 4 × 250 gives 1000. When not captured, Total is left as it was. The
    ''' amount is fully non-exempt and is added to PGR2, the same accumulator p_30 feeds, not to
    ''' PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                .Item("PGR2").Total += .Item("31A").Total


                .Item("31A").Exento = 0

                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

#End Region
End Class
