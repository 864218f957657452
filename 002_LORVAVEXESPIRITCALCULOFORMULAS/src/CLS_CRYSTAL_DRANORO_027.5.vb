' Computes one worker's per-period income concepts. Every method reads and writes entries of a
' shared CLS_COLLECTION_CONCEPTOS, keyed by concept code. Most methods follow one path: take a
' captured amount (Cap1, or the first nonzero of Cap1 to Cap3), set the concept's Total, add it to
' the PGR1 or PGR2 accumulator, and split it into Exento and Gravado. The 30 and 31 methods
' instead cap the exempt part at a multiple of a daily base from gPARAMS02 (UMA_Diario or
' SalarioMinimoDf) and record that part in EX30 or EX31. The p_30 methods also subtract the year's
' EX30 AcumuladoAnual from mANUALES. Accumulators grow with +=, so running a method twice on the
' same collection adds its Total twice, and methods reading DNOM, DPEND, DVIG, DAUS or DIAST need
' those Totals filled in first.
Imports System.Data.OleDb
Imports CLASES_COMPARTIDAS.MODELO_DATOS.ConectionDataBase
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.CONCATENACION
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULO.FICHAS


Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Copies Cap1 into Total only when the concept is marked Capturado. Otherwise Total keeps
    ''' whatever value it already held, because there is no reset to zero here as in the 27D to 29B
    ''' methods. The whole Total goes to PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'REGLA DE CAPTURA MANUAL
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                'INTEGRAR PERCEPCION GRAVADO O EXENTO
                .Item("PGR1").Total += .Item("27B").Total

                ' A zero exemption makes Gravado equal Total; for example, Total 250 gives Exento
                ' 0 and Gravado 250.
                .Item("27B").Exento = 0.0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed, so an accumulator already incremented before the
            ' failure stays incremented and the caller carries on.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Resets Total to zero first, so an uncaptured 27D contributes nothing and a captured one uses
    ''' Cap1. The result is added in full to PGR1 with no exempt share.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    'CODIGO DE NOMINA

                    'DEFAULT
                    mCONCEPTOS.Item("27D").Total = 0.0
                    'REGLA DE CAPTURA MANUAL
                    If mCONCEPTOS.Item("27D").Capturado Then
                        mCONCEPTOS.Item("27D").Total = mCONCEPTOS.Item("27D").Cap1
                    End If
                    'INTEGRAR PERCEPCION GRAVADO O EXENTO
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27D").Total

                    mCONCEPTOS.Item("27D").Exento = 0.0
                    mCONCEPTOS.Item("27D").Gravado = mCONCEPTOS.Item("27D").Total - mCONCEPTOS.Item("27D").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same reset, capture and PGR1 flow as p_27D_AYUDA_TRANSPORTE_, applied to concept 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    'CODIGO DE NOMINA

                    'DEFAULT
                    mCONCEPTOS.Item("27E").Total = 0.0
                    'REGLA DE CAPTURA MANUAL
                    If mCONCEPTOS.Item("27E").Capturado = True Then
                        mCONCEPTOS.Item("27E").Total = mCONCEPTOS.Item("27E").Cap1
                    End If
                    'INTEGRAR PERCEPCION GRAVADO O EXENTO
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27E").Total

                    mCONCEPTOS.Item("27E").Exento = 0.0
                    mCONCEPTOS.Item("27E").Gravado = mCONCEPTOS.Item("27E").Total - mCONCEPTOS.Item("27E").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same flow for concept 28: zero by default, Cap1 when captured, and the full amount goes into
    ''' PGR1 and Gravado.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    'CODIGO DE NOMINA

                    'DEFAULT
                    mCONCEPTOS.Item("28").Total = 0.0
                    'REGLA DE CAPTURA MANUAL
                    If mCONCEPTOS.Item("28").Capturado = True Then
                        mCONCEPTOS.Item("28").Total = mCONCEPTOS.Item("28").Cap1
                    End If
                    'INTEGRAR PERCEPCION GRAVADO O EXENTO
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("28").Total

                    mCONCEPTOS.Item("28").Exento = 0.0
                    mCONCEPTOS.Item("28").Gravado = mCONCEPTOS.Item("28").Total - mCONCEPTOS.Item("28").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same flow for concept 29. p_29_OTRAS_PERCEPCIONES_ also sets 29's Total and adds it to PGR1,
    ''' so calling both in one calculation adds concept 29 to PGR1 twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    'CODIGO DE NOMINA

                    'DEFAULT
                    mCONCEPTOS.Item("29").Total = 0.0
                    'REGLA DE CAPTURA MANUAL
                    If mCONCEPTOS.Item("29").Capturado = True Then
                        mCONCEPTOS.Item("29").Total = mCONCEPTOS.Item("29").Cap1
                    End If
                    'INTEGRAR PERCEPCION GRAVADO O EXENTO
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("29").Total

                    mCONCEPTOS.Item("29").Exento = 0.0
                    mCONCEPTOS.Item("29").Gravado = mCONCEPTOS.Item("29").Total - mCONCEPTOS.Item("29").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same zero-default, Cap1-when-captured, full-to-PGR1 flow, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    'DEFAULT
                    mCONCEPTOS.Item("29B").Total = 0.0
                    'REGLA DE CAPTURA MANUAL
                    If mCONCEPTOS.Item("29B").Capturado = True Then
                        mCONCEPTOS.Item("29B").Total = mCONCEPTOS.Item("29B").Cap1
                    End If
                    'INTEGRAR PERCEPCION GRAVADO O EXENTO
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("29B").Total

                    mCONCEPTOS.Item("29B").Exento = 0.0
                    mCONCEPTOS.Item("29B").Gravado = mCONCEPTOS.Item("29B").Total - mCONCEPTOS.Item("29B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Ignores the Capturado flag and takes the first nonzero of Cap1, Cap2 and Cap3 as a single
    ''' value, not their sum; for example, Cap1 0, Cap2 80 and Cap3 50 give Total 80. If all three
    ''' are zero, Total is left as it was, and that prior value is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'p_29_OTRAS_PERCEPCIONES_ se creo para: agregar las cantidades, de las tres columnas de la captura manual('Cap 1','Cap 2','Cap 3')
        ' al total y sumarlo en el total de las PERCEPCIONES GRAVABLES (PGR1)
        Try
            With mCONCEPTOS
                'REGLA DE CAPTURA MANUAL 
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                'INTEGRAR PERCEPCION GRAVADO O EXENTO
                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0.0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 30 as Cap1 days times the worker's SueldoDiario (or a captured Cap2
    ''' amount). It then splits the result against a 30-day exemption ceiling, reduced by what EX30
    ''' has already accumulated this year. The taxed excess goes to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'DEFAULT - REGLA DE CAPTURA MANUAL
            If mCONCEPTOS.Item("30").Capturado Then
                ' When captured, a nonzero Cap1 is read as a day count and multiplied by
                ' SueldoDiario, while Cap2 is taken as a finished amount; if both are zero, Total
                ' is zero.
                If mCONCEPTOS.Item("30").Cap1 <> 0.0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0.0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0.0
                End If
            Else

                ' Without capture the Cap1 day count is still used, but there is no Cap2 fallback.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The ceiling is 30 days of UMA_Diario or of SalarioMinimoDf, chosen by the concept's
            ' Exento_UMA flag; IIf evaluates both alternatives before picking one.
            Dim limite_exento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Compares the two values through their string forms, so an annual accumulation that
            ' prints the same as the ceiling leaves no exemption; otherwise the amount already
            ' used this year is subtracted.
            If CStr(limite_exento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                limite_exento = 0
            Else
                limite_exento = limite_exento - mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' Clamps at zero when the year's exempt accumulation already exceeds the ceiling.
            limite_exento = IIf(limite_exento <= 0, 0, limite_exento)

            'Averiguar si excede de UMA 
            If mCONCEPTOS.Item("30").Total > limite_exento Then
                mCONCEPTOS.Item("EX30").Total = limite_exento
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = limite_exento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Within the limit everything is exempt: EX30 equals Total and PGR2 receives zero.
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
    ''' Variant of the concept 30 calculation. When not captured, it takes the entitled days from a
    ''' seniority table and prorates them over the days paid this period. The exempt part goes to
    ''' Exento and EX30, but nothing is added to PGR2 here.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim sueldo_UMA As Double, aguinaldo_UMA As Double
                        Dim _DiasCorresponde As Integer, _CapDias As Double, _DiasDelMes As Integer

                        'calcular el sueldo segun UMA (sin prestaciones)
                        sueldo_UMA = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        'calcular el aguinaldo de 30 dias x la uma
                        aguinaldo_UMA = sueldo_UMA * 30
                        ' Remaining exemption for the year is 30 days of the base minus EX30's
                        ' AcumuladoAnual; the next line floors it at zero.
                        aguinaldo_UMA = aguinaldo_UMA - mANUALES.Item("EX30").AcumuladoAnual
                        If aguinaldo_UMA < 0 Then aguinaldo_UMA = 0
                        ' Gets the number of days in the month of the period's FechaInicial; only
                        ' a 31-day month can qualify for the extra day below.
                        _DiasDelMes = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        If mCONCEPTOS.Item("30").Capturado Then
                            ' A captured Cap1 is taken as the amount itself, not as days as in
                            ' p_30_AGUINALDO_.
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                            ' The exemption here is 30 days of the base less the year's
                            ' accumulated exempt amount.
                            If aguinaldo_UMA > mCONCEPTOS.Item("30").Total Then
                                ' The test is strictly greater, but a tie reaches the else branch
                                ' with the same outcome: Exento equals Total and Gravado is zero.
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0.0
                            Else
                                mCONCEPTOS.Item("30").Exento = aguinaldo_UMA
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - aguinaldo_UMA
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        Else
                            'si no esta capturado, se calcula el aguinaldo, segun el periodo, el sueldo y la proporcion de dias calculados segun la antiguedad
                            Dim _bm As Integer = 0
                            ' _bm adds one day to the prorated count only when all five conditions
                            ' hold: a 31-day month, a period Categoria starting with "Q", the
                            ' period's IsMesFin, a worker TipoTrabajador starting with "C", and
                            ' gPARAMS02.PagoConfianza. VB's And evaluates every operand even when
                            ' an earlier one is false.
                            If _DiasDelMes = 31 And Mid$(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then _bm = 1
                            'calcular la proporcion de dias de aguinaldo, segun antiguedad
                            Dim _Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            ' Filters the integration table by trimmed worker type and seniority.
                            ' Single quotes in the type are doubled so the filter expression stays
                            ' well formed, and the seniority is compared as quoted text.
                            Dim dtAguinaldo() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & _Antiguedad & "'")
                            ' With no matching row, _DiasCorresponde and _CapDias stay zero, so
                            ' the Total computed below is zero and fully exempt.
                            If dtAguinaldo.Length > 0 Then
                                _DiasCorresponde = dtAguinaldo(0)("dias_aguinaldo")
                                ' VB's / divides as floating point, so 15 table days give 15/365,
                                ' about 0.0411 per day worked.
                                _CapDias = _DiasCorresponde / 365
                            End If
                            'calcular el aguinaldo normal sobre los dias laborados                                
                            mCONCEPTOS.Item("30").Cap1 = _CapDias
                            ' Example: a factor of 15/365 with DNOM 15, DPEND 0, _bm 1 and
                            ' SueldoDiario 365 gives 15/365 × 16 × 365 = 240.
                            mCONCEPTOS.Item("30").Total = _CapDias * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + _bm) * mTRABAJADOR.SueldoDiario
                            ' Continuing the example: with 3000 of exemption left, the 240 is
                            ' fully exempt; with 100 left, Exento is 100 and Gravado is 140.
                            If aguinaldo_UMA > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0.0
                            Else
                                mCONCEPTOS.Item("30").Exento = aguinaldo_UMA
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - aguinaldo_UMA
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 31 takes the first nonzero of Cap1 to Cap3 when captured, or zero if all are zero.
    ''' When not captured, Total is left as set before this call. The exemption ceiling is 15 days
    ''' of the base and is not reduced by any annual accumulation.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        'DEFAULT - REGLA DE CAPTURA MANUAL
                        If .Item("31").Capturado Then
                            If .Item("31").Cap1 <> 0.0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0.0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0.0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0.0
                            End If
                        End If

                        Dim dLIMITE_EXENTO As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' Example: a base of 100 gives a limit of 1500. Total 2000 gives EX31
                        ' 1500, PGR2 plus 500 and Gravado 500. Total 1200 is fully exempt and adds
                        ' 0 to PGR2.
                        If .Item("31").Total > dLIMITE_EXENTO Then
                            .Item("EX31").Total = dLIMITE_EXENTO
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = dLIMITE_EXENTO
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 31A uses Cap1 when captured and otherwise keeps its existing Total, since there is
    ''' no reset. The full amount goes to PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'CODIGO DE NOMINA
            With mCONCEPTOS
                'DEFAULT - REGLA DE CAPTURA MANUAL
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                'INTEGRAR PERCEPCION GRAVADO O EXENTO
                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0.0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 32B uses Cap1, then Cap2, then zero when captured; when not captured it keeps its
    ''' Total. The whole amount goes into PGR2 rather than PGR1, with no exempt share.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'CODIGO DE NOMINA
            With mCONCEPTOS
                'DEFAULT - REGLA DE CAPTURA MANUAL
                If mCONCEPTOS.Item("32B").Capturado Then

                    If mCONCEPTOS.Item("32B").Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0.0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0.0
                    End If
                End If

                'INTEGRAR PERCEPCION GRAVADO O EXENTO
                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0.0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 40 is paid per day of DVIG minus DAUS and is capped at the base times DNOM days.
    ''' Only concept 40's own Total, Exento and Gravado are set; this method touches no accumulator.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Cambio de calculo de premio de puntualidad
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim dSALARIO_MINIMO_GRAVABLE As Double
            Dim dSALARIO_MINIMO_EXENTO As Double
            Dim dFACTOR_INTEGRAR As Double
            Dim dTOPE_MAXIMO As Double
            With mTRABAJADOR
                ' AplicaUma is compared with the text "SI"; any other value selects
                ' SalarioMinimoDf.
                dSALARIO_MINIMO_GRAVABLE = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dSALARIO_MINIMO_EXENTO = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dFACTOR_INTEGRAR = mCONCEPTOS.Item("DNOM").Total
                ' Ceiling example: a base of 100 with DNOM 15 gives 1500.
                dTOPE_MAXIMO = dSALARIO_MINIMO_GRAVABLE * dFACTOR_INTEGRAR
            End With
            mCONCEPTO = mCONCEPTOS.Item("40")
            With mCONCEPTO
                'REGLA DE CAPTURA MANUAL
                If mCONCEPTO.Capturado Then
                    ' Captured amounts bypass the ceiling, which applies only in the computed
                    ' branch.
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    ' CategoriaFactor "C" pays the Cp rate times the base per day, or else the
                    ' fixed Cc amount, which is not prorated. If neither parameter is positive,
                    ' Total keeps its prior value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0.0 Then
                            .Total = dSALARIO_MINIMO_GRAVABLE * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0.0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        ' Other categories use the Sp rate per day; otherwise Sc is treated as a
                        ' 15-day amount and prorated. For example, Sc 300 with DVIG 15 and DAUS 2
                        ' gives 300 / 15 × 13 = 260.
                        If gPARAMS02.PremioPuntualidadSp > 0.0 Then
                            ' Example: a base of 100, Sp 0.1 and 13 days give 100 × 0.1 × 13 =
                            ' 130, well under a 1500 ceiling.
                            .Total = dSALARIO_MINIMO_GRAVABLE * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0.0 Then
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' A Total equal to the ceiling counts as reaching it; for example, 1600
                    ' against 1500 becomes 1500.
                    If .Total >= dTOPE_MAXIMO Then .Total = dTOPE_MAXIMO
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 40B is either the captured Cap1 or a fixed amount chosen by company, branch and
    ''' position-code prefix. The result is then added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Absences are counted net of DIAST and floored at zero; for example, DAUS
                        ' 2 with DIAST 3 gives 0.
                        Dim ausentismos As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        ausentismos = IIf(ausentismos < 0, 0, ausentismos)

                        ' The "001" rules test prefixes of the trimmed ClavePuesto, and the three
                        ' prefixes cannot overlap. If no rule matches, Total keeps its earlier
                        ' value, because nothing sets a default.
                        If .ClaveCompania.Trim = "001" And Mid$(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If .ClaveCompania.Trim = "001" And Mid$(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        If .ClaveCompania.Trim = "001" And Mid$(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        ' Any absence zeroes the amount for the three "001" position groups. The
                        ' "005" rule below is independent of absences, so its 100 is paid
                        ' regardless.
                        If .ClaveCompania.Trim = "001" And (Mid$(.ClavePuesto.Trim, 1, 3) = "188" Or Mid$(.ClavePuesto.Trim, 1, 2) = "32" Or Mid$(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If ausentismos > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid$(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If

                    End If

                    'ACUMULADO
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total

                    mCONCEPTOS.Item("40B").Exento = 0.0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same structure as p_40_PremioPuntualidad, applied to concept 41 with the PremioAsistencia
    ''' parameters and the same DNOM-based ceiling.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim dSALARIO_MINIMO_GRAVABLE As Double
            Dim dSALARIO_MINIMO_EXENTO As Double
            Dim dFACTOR_INTEGRAR As Double
            Dim dTOPE_MAXIMO As Double
            With mTRABAJADOR
                dSALARIO_MINIMO_GRAVABLE = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dSALARIO_MINIMO_EXENTO = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dFACTOR_INTEGRAR = mCONCEPTOS.Item("DNOM").Total
                dTOPE_MAXIMO = dSALARIO_MINIMO_GRAVABLE * dFACTOR_INTEGRAR
            End With
            mCONCEPTO = mCONCEPTOS.Item("41")
            With mCONCEPTO
                'REGLA DE CAPTURA MANUAL
                If mCONCEPTO.Capturado Then
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0.0 Then
                            .Total = dSALARIO_MINIMO_GRAVABLE * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0.0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' In the non-"C" branch, Sc is tested before Sp, the reverse of
                        ' p_40_PremioPuntualidad. When both are positive, the prorated Sc amount
                        ' wins; for example, Sc 300 over 13 days gives 260.
                        If gPARAMS02.PremioAsistenciaSc > 0.0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0.0 Then
                            .Total = dSALARIO_MINIMO_GRAVABLE * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' Same ceiling as concept 40: computed amounts at or above the base times DNOM
                    ' are cut to that product.
                    If .Total >= dTOPE_MAXIMO Then .Total = dTOPE_MAXIMO
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region
End Class
