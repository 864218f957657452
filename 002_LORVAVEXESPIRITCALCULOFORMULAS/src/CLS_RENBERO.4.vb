' Computes payroll perception concepts for one worker and period by writing the Total, Exento and
' Gravado fields of concepts looked up by code in the mCONCEPTOS collection. Each method works the
' same way: it takes a captured amount or derives one from salary, day counts or global parameters
' in gPARAMS02, splits it into exempt and taxable parts, and for some concepts adds an amount to
' the accumulator concepts PGR1 or PGR2. Several methods read day concepts such as DNOM, DPEND,
' DVIG, DAUS or DIAST, so those must already be computed in the same collection. The aguinaldo
' methods limit the exempt part with annual totals from a second collection, mANUALES.
Imports System.IO.File
Imports System.IO.Path
Imports System.Data.OleDb

Imports Lorvavex.Dialogos

Imports Lorvavex.ESPIRIT.ADO.MODELO
Imports Lorvavex.ESPIRIT.Consultas
Imports Lorvavex.ESPIRIT.CALCULO.FORMULAS.IXTAPA3

Partial Public Class CLS_RENBERO

    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 27E as a fully taxable amount. Total is reset first, so an uncaptured concept
    ''' contributes 0 and a captured one contributes Cap1. The whole Total is added to PGR1 on each
    ''' call, so calling it twice on the same collection counts the amount twice. Like the other
    ''' methods here, it is a Function with no As clause and no Return, so it returns Nothing and
    ''' callers rely only on its changes to mCONCEPTOS.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO

                    ' Resetting here keeps a value from an earlier run from reaching PGR1 when the
                    ' concept is no longer captured.
                    mCONCEPTOS.Item("27E").Total = 0
                    If mCONCEPTOS.Item("27E").Capturado Then
                        mCONCEPTOS.Item("27E").Total = mCONCEPTOS.Item("27E").Cap1
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27E").Total
                    mCONCEPTOS.Item("27E").Exento = 0
                    mCONCEPTOS.Item("27E").Gravado = mCONCEPTOS.Item("27E").Total - mCONCEPTOS.Item("27E").Exento

                End With
            End With
        Catch ex As Exception
            ' Errors are shown and not rethrown. A missing key such as PGR1 leaves 27E with its
            ' Total set but its Exento and Gravado unchanged.
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same steps as p_27E_UTILES_ESCOLARES_ for concept 28: Total is Cap1 when captured and 0
    ''' otherwise, all of it is added to PGR1, and none of it is exempt.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO

                    mCONCEPTOS.Item("28").Total = 0
                    If mCONCEPTOS.Item("28").Capturado Then

                        mCONCEPTOS.Item("28").Total = mCONCEPTOS.Item("28").Cap1

                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("28").Total
                    mCONCEPTOS.Item("28").Exento = 0
                    mCONCEPTOS.Item("28").Gravado = mCONCEPTOS.Item("28").Total - mCONCEPTOS.Item("28").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same steps as p_27E_UTILES_ESCOLARES_ for concept 29. p_29_OTRAS_PERCEPCIONES_ also writes
    ''' concept 29 and also adds it to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO

                    mCONCEPTOS.Item("29").Total = 0
                    If mCONCEPTOS.Item("29").Capturado Then
                        mCONCEPTOS.Item("29").Total = mCONCEPTOS.Item("29").Cap1
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("29").Total
                    mCONCEPTOS.Item("29").Exento = 0
                    mCONCEPTOS.Item("29").Gravado = mCONCEPTOS.Item("29").Total - mCONCEPTOS.Item("29").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same steps as p_27E_UTILES_ESCOLARES_ for concept 29B, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO

                    mCONCEPTOS.Item("29B").Total = 0
                    If mCONCEPTOS.Item("29B").Capturado Then
                        mCONCEPTOS.Item("29B").Total = mCONCEPTOS.Item("29B").Cap1
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("29B").Total
                    mCONCEPTOS.Item("29B").Exento = 0
                    mCONCEPTOS.Item("29B").Gravado = mCONCEPTOS.Item("29B").Total - mCONCEPTOS.Item("29B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 29 from the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado.
    ''' Total is not reset, so when all three are 0 the Total already in the concept is kept, for
    ''' example the value p_29_BONO_ left, and it is added to PGR1 again.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Priority example: Cap1 = 0, Cap2 = 500, Cap3 = 200 gives Total 500.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                !PGR1.Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes aguinaldo concept 30 and splits it against an annual exempt cap. The exempt part
    ''' goes to EX30, and only the taxable excess is added to PGR2. The method is Overridable so a
    ''' derived formula class can replace it.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then

                ' When captured, Cap1 is a number of days paid at SueldoDiario. Cap2 is a direct
                ' amount used only when Cap1 is 0.
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap2)
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' Not captured still uses Cap1 as days, so an uncaptured concept whose Cap1 is 0
                ' gives Total 0.
                mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
            End If

            ' The exempt cap is 30 zone minimum wages, reduced below by what mANUALES already
            ' records as exempt for the year.
            Dim ADO_Aguinaldo As Double = (gPARAMS02.SalarioMinimoZona * 30)

            ' Comparing the string forms treats values that print the same as equal and gives
            ' exactly 0, instead of a tiny floating-point remainder from the subtraction.
            If CStr(ADO_Aguinaldo) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                ADO_Aguinaldo = 0
            Else
                ADO_Aguinaldo = ADO_Aguinaldo - mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' A cap of 0 or less becomes 0.01. The first branch below then applies to any positive
            ' Total, exempting only 0.01.
            ADO_Aguinaldo = IIf(ADO_Aguinaldo <= 0, 0.01, ADO_Aguinaldo)

            ' Example: SalarioMinimoZona 100 gives a cap of 3000; an annual EX30 of 1000 leaves
            ' 2000. A Total of 2500 then gives EX30 and Exento 2000, Gravado 500, and PGR2
            ' increases by 500.
            If mCONCEPTOS.Item("30").Total > ADO_Aguinaldo Then

                mCONCEPTOS.Item("EX30").Total = ADO_Aguinaldo
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = ADO_Aguinaldo
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else

                ' Total within the cap is fully exempt, so PGR2 increases by 0 and Gravado is 0.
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
    ''' Variant of the aguinaldo calculation for regular payroll runs. A captured Cap1 is taken as
    ''' the amount itself, not as days. Otherwise the method computes a proportional share from the
    ''' worker's aguinaldo days per year, the period's paid days and SueldoDiario. It then splits
    ''' the result between Exento and Gravado and copies Exento to EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim ADO_ANT As Integer
                        Dim DIAS_AGUINALDO As Integer
                        Dim FACTOR_PARCIALIDAD_AGUINALDO As Double
                        Dim DIAS_DEL_MES As Integer
                        Dim MyRow() As DataRow
                        Dim SalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona
                        ' As in p_30_AGUINALDO_, this exempt cap of 30 zone minimum wages is
                        ' reduced by the annual exempt already accumulated, down to 0. This method
                        ' also never adds the taxable part to PGR2.
                        Dim ADO_Aguinaldo As Double = (SalarioMinimoZona * 30) - mANUALES.Item("EX30").AcumuladoAnual
                        If ADO_Aguinaldo < 0 Then ADO_Aguinaldo = 0

                        ' Inside the nested With blocks, .FechaInicial refers to mPERIODO, the
                        ' innermost one. The month length only matters for the extra day tested
                        ' below.
                        DIAS_DEL_MES = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        If mCONCEPTOS.Item("30").Capturado Then

                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1

                            ' When the cap equals Total, the Else branch gives Exento = Total and
                            ' Gravado = 0, the same result as the If branch.
                            If ADO_Aguinaldo > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = ADO_Aguinaldo
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - ADO_Aguinaldo
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        Else

                            Dim SUMA_QUINCENAL As Integer = 0

                            ' One extra day is paid only when all five conditions hold: a 31-day
                            ' month, a period category starting with Q, a month-end period, a
                            ' worker type starting with C, and PagoConfianza enabled. VB And
                            ' evaluates every operand, so each property is read even when an
                            ' earlier test is False.
                            If DIAS_DEL_MES = 31 And _
                                Mid(mPERIODO.Categoria, 1, 1) = "Q" _
                                And mPERIODO.IsMesFin _
                                And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
                                And gPARAMS02.PagoConfianza Then

                                SUMA_QUINCENAL = 1
                            End If

                            ' DateDiff by year counts calendar-year boundaries crossed, not
                            ' completed years. Joining in December of one year with a period
                            ' ending in January of the next gives 1, so ADO_ANT is 2.
                            ADO_ANT = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                            ' Looks up the integration row by worker type and seniority. The
                            ' seniority is compared as a quoted string, and only the first
                            ' matching row is used.
                            MyRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ADO_ANT & "'")
                            ' With no matching row, DIAS_AGUINALDO and the factor stay 0, so Total
                            ' becomes 0 and Cap1 is overwritten with 0.
                            If MyRow.Length > 0 Then

                                DIAS_AGUINALDO = MyRow(0)("dias_aguinaldo")
                                ' Example: 15 aguinaldo days gives a factor of 15 / 365, about
                                ' 0.0411 per paid day.
                                FACTOR_PARCIALIDAD_AGUINALDO = DIAS_AGUINALDO / 365 ' DIAS DE AGUINALDO ENTRE 365

                            End If


                            ' Cap1 keeps the daily factor. Code that later reads Cap1 of concept
                            ' 30 after an uncaptured run sees this factor, not a captured value.
                            mCONCEPTOS.Item("30").Cap1 = FACTOR_PARCIALIDAD_AGUINALDO
                            ' Example: factor 15/365, DNOM 15, DPEND 0, the extra day 1 and
                            ' SueldoDiario 365 give 15/365 × 16 × 365 = 240.
                            mCONCEPTOS.Item("30").Total = FACTOR_PARCIALIDAD_AGUINALDO * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + SUMA_QUINCENAL) * mTRABAJADOR.SueldoDiario

                            If ADO_Aguinaldo > mCONCEPTOS.Item("30").Total Then

                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = ADO_Aguinaldo
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - ADO_Aguinaldo
                            End If

                            ' EX30 mirrors the exempt part for this period. The annual limit is
                            ' read from mANUALES, not from this value.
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
    ''' Computes profit-sharing concept 31. Its exempt cap is 15 times the minimum wage returned by
    ''' GetSalarioMinimo_ for this worker and period, and the taxable excess goes to PGR2 and the
    ''' exempt part to EX31. When the concept is not captured, the Total already in the collection
    ''' is split unchanged.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("31").Capturado Then
                            ' The first nonzero captured field wins, in the order Cap1, Cap2,
                            ' Cap3. If all three are zero, Total is 0.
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

                        ' Unlike aguinaldo, this cap is not reduced by any annual accumulation.
                        Dim VAR_ADO1 As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)

                        ' Example: a minimum wage of 100 gives a cap of 1500. A Total of 2000
                        ' gives EX31 and Exento 1500, Gravado 500, and PGR2 increases by 500.
                        If .Item("31").Total > VAR_ADO1 Then
                            !EX31.Total = VAR_ADO1
                            !PGR2.Total += (.Item("31").Total - !EX31.Total)
                            .Item("31").Exento = VAR_ADO1
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            !EX31.Total = .Item("31").Total
                            !PGR2.Total += (.Item("31").Total - !EX31.Total)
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
    ''' Sets concept 31A as fully taxable and adds it to PGR1. Total is replaced by Cap1 only when
    ''' captured; otherwise the existing Total is kept and still added.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                !PGR1.Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 32B from Cap1, or from Cap2 when Cap1 is 0. The whole Total is added to PGR2
    ''' rather than PGR1 and none of it is exempt. An uncaptured concept keeps its existing Total.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                !PGR2.Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes punctuality premium 40, either from captured fields or from gPARAMS02 rates that
    ''' depend on whether the worker's CategoriaFactor is C. A computed amount is capped at
    ''' SalarioMinimoDf times the DNOM days. The premium is fully taxable, and this method adds
    ''' nothing to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim smm As Double = gPARAMS02.SalarioMinimoDf
                Dim sm2 As Double = gPARAMS02.SalarioMinimoZona

                Dim Diasq As Double = mCONCEPTOS.Item("DNOM").Total
                ' The cap uses SalarioMinimoDf, not the zone wage. Example: 100 × 15 DNOM days =
                ' 1500.
                Dim doble As Double = smm * Diasq


                With mCONCEPTOS.Item("40")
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
                        ' For category C, a per-day rate (Cp) takes precedence over a flat amount
                        ' (Cc). If neither is positive, Total keeps its previous value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' Example: smm 100, Cp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 × 13
                                ' = 130.
                                .Total = smm * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = smm * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Sc is treated as an amount per 15 days and prorated over the
                                ' days worked. Example: Sc 300 with 13 days gives 260.
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' The cap applies only to computed amounts; a captured Total is never
                        ' capped.
                        If .Total >= doble Then .Total = doble

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes premium 40B from Cap1 when captured. Otherwise it applies fixed amounts by company,
    ''' branch and position-code prefix, and the result is added to PGR1 as fully taxable. When no
    ''' rule matches, the Total already in the concept is kept and added.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Absence days beyond DIAST, clamped at 0. Example: DAUS 3 and DIAST 1
                        ' give 2, which removes the premium for the company 001 positions below.
                        Dim DifAusInc As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        DifAusInc = IIf(DifAusInc < 0, 0, DifAusInc)

                        ' Prefixes are compared on the trimmed position code. Mid returns the
                        ' shorter string when the code has fewer characters, so a short code never
                        ' matches a longer prefix.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300.0
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200.0
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200.0
                        End If

                        ' This check runs after the amounts are set, so any positive DifAusInc
                        ' zeroes the premium for positions 188, 187 and 32 of company 001.
                        If .ClaveCompania.Trim = "001" And _
                           (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then

                            If DifAusInc > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If

                        End If

                        ' This rule comes after the absence check, so company 005, branch 012,
                        ' position 188 gets 100 even with absences.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then

                            mCONCEPTOS.Item("40B").Total = 100.0

                        End If

                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes attendance premium 41 with the same structure, cap and tax treatment as
    ''' p_40_PremioPuntualidad, using the PremioAsistencia parameters. It adds nothing to PGR1 or
    ''' PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim smm As Double = gPARAMS02.SalarioMinimoDf
                Dim sm2 As Double = gPARAMS02.SalarioMinimoZona

                Dim Diasq As Double = mCONCEPTOS.Item("DNOM").Total
                Dim doble As Double = smm * Diasq

                With mCONCEPTOS.Item("41")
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
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = smm * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            ' Unlike the punctuality premium, the flat amount Sc (prorated by 15)
                            ' is checked before the per-day rate Sp. When both are positive, Sc
                            ' decides the result.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = smm * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' As with premium 40, only computed amounts are capped at smm × DNOM;
                        ' captured amounts pass through unchanged.
                        If .Total >= doble Then .Total = doble

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function


End Class
