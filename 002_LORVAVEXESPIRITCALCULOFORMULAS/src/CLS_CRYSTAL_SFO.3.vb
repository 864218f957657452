' Calculates payroll earning concepts for one worker and one period. Each method reads the
' captured values of a concept (Capturado, Cap1 to Cap3) from a collection keyed by concept code,
' then writes back Total, Exento and Gravado. Several methods also add the taxable part to the
' running accumulators "PGR1" or "PGR2" with +=, so each method must run only once per
' calculation, or the accumulator counts the amount twice. The exempt portions are capped by
' minimum-wage values from gPARAMS02, by a seniority table or by annual totals in mANUALES.
' Exceptions are caught in every method and shown in a message box, so a failure leaves the
' collection partly updated.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MODELO.HELPER
Imports LORVAVEX.ESPIRIT.CALCULO.DATA
Imports LORVAVEX.ESPIRIT.CALCULO.HELPER

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    ''' <summary>
    ''' The concept "27E" takes its amount only when it is flagged as captured, and the whole amount
    ''' is taxable. For example, a captured Cap1 of 500 gives Total 500, Exento 0 and Gravado 500,
    ''' and raises PGR1 by 500.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' The total is reset before the captured check. An uncaptured concept then adds
                ' zero to PGR1 instead of a total left over from an earlier run.
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1

                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With
        Catch ex As Exception
            ' The exception is reported and swallowed, so the payroll run goes on with whatever
            ' fields were set before the failure.
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This uses the same pattern as the "27E" method, for concept "28": the captured Cap1 or zero
    ''' becomes the total, and all of it is taxable and added to PGR1.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("28").Total = 0
                If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1

                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This uses the same captured-or-zero pattern for concept "29". p_29_OTRAS_PERCEPCIONES_ also
    ''' adds the total of "29" to PGR1, so running both in one calculation counts it twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("29").Total = 0
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This uses the same captured-or-zero pattern for concept "29B", which is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("29B").Total = 0
                If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1

                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Capturado flag is ignored here. The first non-zero value among Cap1, Cap2 and Cap3
    ''' becomes the total. For example, Cap1 0, Cap2 250 and Cap3 100 give 250.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' When all three captures are zero, Total is not reset and keeps whatever value
                ' the concept already held. That value is still added to PGR1.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = (.Item("29").Cap2)
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = (.Item("29").Cap3)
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
    ''' Sets the total for concept "30" and splits it into exempt and taxable parts. The exempt part
    ''' is capped at 30 times the zone minimum wage, minus the exempt amount already accumulated
    ''' this year in mANUALES "EX30". The taxable excess goes to PGR2.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim SalMin As Double
        Try
            With mCONCEPTOS


                ' When captured, a non-zero Cap1 is read as a number of days and multiplied by the
                ' daily wage, and a non-zero Cap2 is read as a fixed amount. When not captured,
                ' Cap1 times the daily wage is used anyway.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = CDbl(.Item("30").Cap1) * mTRABAJADOR.SueldoDiario
                End If

                ' This is the yearly exemption cap. With a zone minimum of 100, the cap is 3000.
                ' If 1000 was already exempted this year, 2000 remains.
                SalMin = gPARAMS02.SalarioMinimoZona * 30

                ' The comparison is made on the text forms of both numbers. When they match
                ' exactly, no exemption room remains.
                If CStr(SalMin) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    SalMin = 0
                Else
                    SalMin -= mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' A remaining cap of zero or less becomes 0.01. For example, an accumulated 3500
                ' against a cap of 3000 leaves -500, which becomes 0.01. A total of 1000 then
                ' gives Exento 0.01, Gravado 999.99, and PGR2 rises by 999.99.
                SalMin = IIf(SalMin <= 0, 0.01, SalMin)

                ' Above the remaining cap, the cap is exempt and the rest is taxable. Otherwise
                ' the whole total is exempt and PGR2 gains zero. EX30 mirrors the exempt part in
                ' both branches.
                If .Item("30").Total > SalMin Then
                    .Item("EX30").Total = SalMin
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = SalMin
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This variant exempts up to 30 times the zone minimum without deducting the annual
    ''' accumulation. It does not touch PGR2. When the concept is not captured, it derives the total
    ''' from a per-seniority days table.
    ''' </summary>
    Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim CategoriaFac As Integer, DiasCobro As Integer
                        Dim SalMin, SalMinExento As Double

                        SalMin = gPARAMS02.SalarioMinimoZona
                        SalMinExento = SalMin * 30
                        ' The number of days in the period's starting month matters only for the
                        ' 31-day test in iniAguinaldo.
                        DiasCobro = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' Here a captured Cap1 is the amount itself, not a number of days as in
                        ' p_30_AGUINALDO_.
                        If .Item("30").Capturado Then
                            .Item("30").Total = .Item("30").Cap1
                            ' The test is strict, but a total equal to the cap still ends with
                            ' Exento equal to the total and Gravado 0 through the else branch.
                            If SalMinExento > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = SalMinExento
                                .Item("30").Gravado = .Item("30").Total - SalMinExento
                            End If
                            .Item("EX30").Total = .Item("30").Exento
                        Else
                            Dim NumeroDias As Integer
                            Dim NumFactor As Double
                            Dim iniAguinaldo As Boolean
                            CategoriaFac = 0
                            ' One extra day (CategoriaFac = 1) is added only when all of these
                            ' hold: the month has 31 days, the period category starts with "Q",
                            ' the period is flagged as month end, the worker type starts with "C",
                            ' and PagoConfianza is set.
                            iniAguinaldo = (DiasCobro = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q") And (mPERIODO.IsMesFin = True) And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And (gPARAMS02.PagoConfianza = True)
                            If iniAguinaldo = True Then CategoriaFac = 1

                            Dim nAntiguedad As Integer
                            ' Completed years at the period end, plus one. Joining in December
                            ' 2020 with a period ending in January 2021 gives 0, so nAntiguedad
                            ' is 1.
                            nAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            Dim dvTiposIntegracion As DataRow()
                            ' Finds the seniority row for the worker type. If no row matches,
                            ' NumFactor stays 0 and the computed total is 0. A row with
                            ' dias_aguinaldo 15 gives a factor of 15/365, about 0.0411.
                            dvTiposIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & nAntiguedad & "'")
                            If dvTiposIntegracion.Length > 0 Then
                                NumeroDias = CInt(dvTiposIntegracion(0).Item("dias_aguinaldo"))
                                NumFactor = NumeroDias / 365
                            End If

                            ' The derived factor overwrites Cap1, so afterwards the concept's Cap1
                            ' holds the factor rather than a captured value.
                            .Item("30").Cap1 = NumFactor

                            ' For example, a factor of 15/365, DNOM 15, DPEND 0, the extra day 1
                            ' and a daily wage of 365 give 15/365 × 16 × 365 = 240.
                            .Item("30").Total = NumFactor * (.Item("DNOM").Total + .Item("DPEND").Total + CategoriaFac) * mTRABAJADOR.SueldoDiario
                            If SalMinExento > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = SalMinExento
                                .Item("30").Gravado = .Item("30").Total - SalMinExento
                            End If
                            .Item("EX30").Total = .Item("30").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "31" from the first non-zero captured value. Its exemption is capped at 15
    ''' times the minimum from GetSalarioMinimo_, and the excess goes to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' When not captured, Total is left as it was, and the exempt split below
                        ' works on that existing value.
                        If .Item("31").Capturado Then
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

                        Dim SalMin As Double
                        ' With GetSalarioMinimo_ returning 100, the cap is 1500. A total of 2000
                        ' then gives Exento 1500 and Gravado 500, and PGR2 rises by 500. EX31
                        ' holds the exempt part.
                        SalMin = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                        If .Item("31").Total > SalMin Then
                            .Item("EX31").Total = SalMin
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = SalMin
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
    ''' A captured Cap1 becomes the total of "31A". When not captured, the previous total is kept.
    ''' All of it is taxable and added to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 is used first, then Cap2, when the concept is captured. The fully taxable total goes to
    ''' PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept "40" from captured values or from gPARAMS02 premium settings. Only computed
    ''' amounts are capped. The whole result is taxable, and nothing is added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim SalarioMinimoDf As Double, SalarioMinimoZona As Double
                        Dim DiasTrabajados As Double, Exento As Double


                        SalarioMinimoDf = gPARAMS02.SalarioMinimoDf
                        SalarioMinimoZona = gPARAMS02.SalarioMinimoZona()
                        DiasTrabajados = .Item("DNOM").Total
                        ' The local Exento is an upper limit for the computed premium, not the
                        ' exempt part. With a DF minimum of 100 and DNOM of 15, it is 1500.
                        Exento = SalarioMinimoDf * DiasTrabajados

                        With .Item("40")

                            ' A captured premium is the first non-zero value among Cap1 to Cap3,
                            ' and it is not capped by the limit below.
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
                                ' Category "C" uses the per-day factor Cp on the DF minimum, or
                                ' else the flat amount Cc. Other categories use Sp per day, or
                                ' else Sc prorated over 15 days. Days are DVIG minus DAUS. For
                                ' example, Sc 300 with DVIG 15 and DAUS 1 gives 300/15 × 14 = 280.
                                ' If no parameter is positive, Total keeps its previous value.
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    If gPARAMS02.PremioPuntualidadCp > 0 Then
                                        .Total = SalarioMinimoDf * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                    ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                        .Total = gPARAMS02.PremioPuntualidadCc
                                    End If
                                Else
                                    If gPARAMS02.PremioPuntualidadSp > 0 Then
                                        .Total = SalarioMinimoDf * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                    ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                        .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                    End If
                                End If

                                ' For example, Cp 0.1, a DF minimum of 100 and 15 days with no
                                ' absences give 150. That is below a limit of 1500, so it stays
                                ' 150.
                                If .Total >= Exento Then .Total = Exento

                            End If

                            ' The concept is marked fully taxable, whatever limit was applied
                            ' above.
                            .Exento = 0
                            .Gravado = .Total - .Exento
                        End With

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assigns fixed premium amounts by company, branch and position prefix. Later matching If
    ''' blocks overwrite earlier ones. When no rule matches and the concept is not captured, Total
    ''' keeps its previous value.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Total As Double

                    If .Item("40B").Capturado Then
                        .Item("40B").Total = .Item("40B").Cap1
                    Else
                        ' The unqualified Total here is the local variable, not the concept's
                        ' field. It holds DAUS minus DIAST, floored at 0, and any positive value
                        ' cancels the company "001" premiums below.
                        Total = .Item("DAUS").Total - .Item("DIAST").Total
                        Total = IIf(Total < 0, 0, Total)

                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            .Item("40B").Total = 300
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                            .Item("40B").Total = 200
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                            .Item("40B").Total = 200
                        End If


                        ' For example, company "001" with position "1881": DAUS 2 and DIAST 2 give
                        ' 0, so 300 stands. DAUS 3 and DIAST 1 give 2, so the premium becomes 0.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                            If Total > 0 Then
                                .Item("40B").Total = 0
                            End If
                        End If

                        ' This check runs after the cancellation rule, so it applies only to
                        ' company "005", branch "012" with a position starting "188", whatever the
                        ' absence count.
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            .Item("40B").Total = 100
                        End If

                    End If

                    ' The resulting premium is fully taxable and added to PGR1.
                    .Item("PGR1").Total += .Item("40B").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This mirrors p_40_PremioPuntualidad for concept "41", with the same captured path,
    ''' DF-minimum limit and fully taxable result. One difference: for categories other than "C",
    ''' the prorated flat Sc is checked before the per-day factor Sp.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim SalarioMinimoDf As Double, SalarioMinimoZona As Double
                        Dim DiasTrabajados As Double, Exento As Double

                        SalarioMinimoDf = gPARAMS02.SalarioMinimoDf()
                        SalarioMinimoZona = gPARAMS02.SalarioMinimoZona()
                        DiasTrabajados = .Item("DNOM").Total

                        Exento = SalarioMinimoDf * DiasTrabajados

                        With .Item("41")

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
                                        .Total = SalarioMinimoDf * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                    ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                        .Total = gPARAMS02.PremioAsistenciaCc
                                    End If
                                Else
                                    ' When both Sc and Sp are positive, Sc wins. For example, Sc
                                    ' 300 with 14 days present gives 280, whatever Sp is.
                                    If gPARAMS02.PremioAsistenciaSc > 0 Then
                                        .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                    ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                        .Total = SalarioMinimoDf * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                    End If
                                End If

                                ' The limit again applies only to computed amounts. A captured
                                ' total passes through unchanged even if it exceeds the DF minimum
                                ' times DNOM.
                                If .Total >= Exento Then .Total = Exento

                            End If

                            .Exento = 0
                            .Gravado = .Total - .Exento
                        End With

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
