' Payroll income concepts for one worker and one period. Each method reads a concept from the
' collection by its code, works out its Total and splits it into Exento and Gravado, and several
' also add the amount to the shared PGR1 or PGR2 running totals in the same collection. Captured
' values (Capturado with Cap1 to Cap3) usually override the computed amount. Some methods read
' other concepts (DNOM, DPEND, DVIG, DAUS, DIASO, DIASR) or annual accumulations (EX30), so those
' must already be filled when these run. 41C also overwrites 40B, so the order of calls decides
' which value 40B ends with.
Imports LORVAVEX.ESPIRIT.TABLAS
Imports LORVAVEX.ESPIRIT.HELPERS

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO

#Region "==================================== PERCEPCIONES"
    ''' <summary>
    ''' Resets concept 29 to zero and takes Cap1 only when it is captured. The whole amount is
    ''' taxable.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            With mCONCEPTOS
                ' Clearing Total first means that an uncaptured run always yields 0 and never
                ' keeps a stale value.
                .Item("29").Total = 0
                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                ' PGR1 is accumulated with +=, so each call adds this amount again; running the
                ' method twice in one calculation counts the bonus twice.
                .Item("PGR1").Total += .Item("29").Total

                '[CALCULOS_NECESARIOS_PARA_PERCEPCIONES]

                '                P02 - NO GRAVADO
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            ' Errors are shown and swallowed, so the calculation goes on with whatever fields were
            ' already written, and nothing is assigned to the function's return value.
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as p_29_BONO_ for concept 29B: reset, take captured Cap1, add to PGR1, all
    ''' taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado = True Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total

                '[CALCULOS_NECESARIOS_PARA_PERCEPCIONES]

                '                P02 - NO GRAVADO
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes the same concept 29 as p_29_BONO_ but does not reset Total or check Capturado. It
    ''' takes the first nonzero of Cap1, Cap2 and Cap3; if all three are zero, Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            With mCONCEPTOS
                '[CALCULOS_NECESARIOS_PARA_PERCEPCIONES]
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                Else
                    If .Item("29").Cap2 <> 0 Then
                        .Item("29").Total = .Item("29").Cap2
                    Else
                        If .Item("29").Cap3 <> 0 Then
                            .Item("29").Total = .Item("29").Cap3
                        End If
                    End If
                End If
                ' PGR1 also receives concept 29 here, so calling both this method and p_29_BONO_
                ' adds 29 to PGR1 twice.
                .Item("PGR1").Total += .Item("29").Total
                '                P02 - NO GRAVADO
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Year-end bonus where Cap1 is a number of days times SueldoDiario. The exempt part is capped
    ''' at 30 zone minimum wages minus what EX30 has already accumulated in the year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            Dim LimiteExento As Double

            'PERFIL PARA TODOS
            '[CALCULOS_NECESARIOS_PARA_PERCEPCIONES]
            'PERFIL PARA CADA UNO
            With mCONCEPTOS
                ' When captured, Cap1 (days) wins, then Cap2 (a direct amount), else 0. When not
                ' captured, Cap1 is still read as days.
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                LimiteExento = gPARAMS02.SalarioMinimoZona * 30

                ' The values are compared as strings, so equality needs the same textual form. An
                ' accumulated amount that exactly equals the cap leaves no exempt room.
                If CStr(LimiteExento) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    LimiteExento = 0
                Else
                    LimiteExento = LimiteExento - mANUALES("EX30").AcumuladoAnual
                End If
                ' A remaining limit of zero or less becomes 0.01. For example, with a cap of 6000
                ' fully used and a Total of 1500, Exento is 0.01 and Gravado is 1499.99.
                LimiteExento = IIf(LimiteExento <= 0, 0.01, LimiteExento)
                '                P02 - NO GRAVADO
                If .Item("30").Total > LimiteExento Then
                    .Item("EX30").Total = LimiteExento
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = LimiteExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else
                    ' At or below the limit the whole amount is exempt, so the PGR2 addition is
                    ' zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Payroll variant of the year-end bonus. Captured Cap1 is used as a direct amount. Otherwise
    ''' the amount is derived from a per-type, per-seniority day count in the integration table,
    ''' applied to days worked and the daily wage.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            Dim FactorAguinaldo As Double = 0

            With mCONCEPTOS
                Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoZona
                ' The remaining annual room is clamped to 0 here, not to 0.01 as in
                ' p_30_AGUINALDO_, so an exhausted limit makes the whole amount taxable.
                Dim LimiteExento_ As Double = SalarioMinimo * 30 - mANUALES("EX30").AcumuladoAnual
                If LimiteExento_ < 0 Then LimiteExento_ = 0
                ' The day count is taken from the month of the period's start date, while
                ' seniority below uses the end date.
                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                'PERFIL PARA TODOS
                '[CALCULOS_NECESARIOS_PARA_PERCEPCIONES]
                'PERFIL PARA CADA UNO
                If .Item("30").Capturado = True Then
                    .Item("30").Total = .Item("30").Cap1
                    ' When the Total equals the limit, the Else branch runs, which also gives
                    ' Gravado 0. Like p_30_AGUINALDO_, this cap of 30 minimum wages is reduced by the
                    ' annual EX30 accumulated amount, but it adds nothing to PGR2.
                    If LimiteExento_ > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = LimiteExento_
                        .Item("30").Gravado = .Item("30").Total - LimiteExento_
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                Else
                    Dim dias_aguinaldo As Integer
                    Dim days_bono As Integer = 0

                    ' One extra day is paid only when every condition holds: a 31-day month, a
                    ' category starting with Q, a month-end period, a worker type starting with C
                    ' and PagoConfianza on. And does not short-circuit, so every operand is
                    ' evaluated.
                    If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        days_bono = 1
                    End If

                    ' Completed years of service plus one. A hire in one December and a period
                    ' ending the next January gives 0, so antiguedad is 1.
                    Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' Single quotes in the worker type are doubled so that the DataTable filter
                    ' expression stays valid. Seniority is compared as text in the filter.
                    Dim rows() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
                    ' With no matching row, FactorAguinaldo stays 0 and the bonus comes out as 0.
                    If rows.Length > 0 Then
                        dias_aguinaldo = rows(0).Item("dias_aguinaldo")
                        FactorAguinaldo = dias_aguinaldo / 365
                    End If
                    ' Cap1 is overwritten with the computed factor, so the uncaptured path stores
                    ' the factor instead of a captured amount.
                    .Item("30").Cap1 = FactorAguinaldo
                    ' Example: 15 bonus days gives 15/365 ≈ 0.0411; DNOM 15, DPEND 0 and one bonus
                    ' day give 16 days; at a daily wage of 300 the Total is about 197.26.
                    .Item("30").Total = FactorAguinaldo * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + days_bono) * mTRABAJADOR.SueldoDiario

                    If LimiteExento_ > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = LimiteExento_
                        .Item("30").Gravado = .Item("30").Total - LimiteExento_
                    End If
                    ' EX30 gets this period's exempt part, which feeds the annual EX30
                    ' accumulation read at the start of the method.
                    .Item("EX30").Total = .Item("30").Exento

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Profit-sharing payment. The nested With blocks leave mCONCEPTOS as the innermost target, so
    ''' every .Item call reads concepts. If the concept is not captured, Total keeps its prior
    ''' value.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all three are
                        ' zero.
                        If .Item("31").Capturado = True Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            Else
                                If .Item("31").Cap2 <> 0 Then
                                    .Item("31").Total = .Item("31").Cap2
                                Else
                                    If .Item("31").Cap3 <> 0 Then
                                        .Item("31").Total = .Item("31").Cap3
                                    Else
                                        .Item("31").Total = 0
                                    End If
                                End If
                            End If
                        End If

                        ' The exempt cap is 15 minimum wages as returned by GetSalarioMinimo_ for
                        ' this worker and period.
                        Dim LimiteExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        ' Example: a minimum wage of 200 gives a cap of 3000. A Total of 5000
                        ' gives EX31 3000, PGR2 +2000 and Gravado 2000; a Total of 2500 is fully
                        ' exempt.
                        If .Item("31").Total > LimiteExento Then
                            .Item("EX31").Total = LimiteExento
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = LimiteExento
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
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
    ''' Special bonus: takes captured Cap1, otherwise keeps the existing Total. It adds to PGR1 and
    ''' is fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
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
    ''' Retirement bonus: captured Cap1, then Cap2, else 0. It goes to PGR2 rather than PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    Else
                        If .Item("32B").Cap2 <> 0 Then
                            .Item("32B").Total = .Item("32B").Cap2
                        Else
                            .Item("32B").Total = 0
                        End If
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                .Item("32B").Exento = 0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Punctuality award. For the listed worker types it is computed from the minimum wage and the
    ''' days in force less absences. It is capped at minimum wage times normal days, and the cap
    ''' limits the Total, not the exempt part.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]

            'PERFIL PARA TODOS
            Dim SM As Double = gPARAMS02.SalarioMinimoDf
            Dim SMzona As Double = gPARAMS02.SalarioMinimoZona
            Dim DiasNormales As Double = mCONCEPTOS("DNOM").Total
            ' For example, SalarioMinimoDf 200 with DNOM 15 caps the award at 3000.
            Dim LimiteExento As Double = SM * DiasNormales

            'PERFIL PARA CADA UNO
            With mCONCEPTOS("40")
                ' Captured values bypass both the formula and the cap.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else

                    'PREMIO DE FORMADORES    "CEN,CJH"
                    'PREMIO DE AUXILIARES    "CAM"
                    If InStr(",CEN,CJH,CAM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                        ' Cp, a factor on minimum-wage days, takes priority over Cc, a fixed
                        ' amount. If neither is positive, Total is left as it was. Example: 200 ×
                        ' 0.1 × (15 − 1) = 280.
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = SM * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    End If

                    If .Total >= LimiteExento Then
                        .Total = LimiteExento
                    End If
                End If
                ' Fully taxable, and this award is not added to PGR1 or PGR2.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Alternate punctuality award for workers whose TipoFactor is SAK: the daily wage times the
    ''' PremioPuntualidadSp factor times (DVIG + DPEND − DAUS). p_41C_PREMIO_ASISTENCIA_CC_ can
    ''' later overwrite 40B.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            With mCONCEPTOS
                ' Other factor types without a captured value keep the existing Total.
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    If mTRABAJADOR.TipoFactor.Trim = "SAK" Then
                        .Item("40B").Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total)
                    End If
                End If
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Attendance award, the same scheme as p_40_PremioPuntualidad but using the PremioAsistencia
    ''' parameters, including the cap at minimum wage times normal days.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            Dim InasistenciaHoras As Double
            'PERFIL PARA TODOS
            Dim SM As Double = gPARAMS02.SalarioMinimoDf
            Dim SMzona As Double = gPARAMS02.SalarioMinimoZona
            Dim DiasNormales As Double = mCONCEPTOS("DNOM").Total
            Dim LimiteExento As Double = SM * DiasNormales

            'PERFIL PARA CADA UNO
            With mCONCEPTOS("41")
                If .Capturado = True Then  'VERIFICAMOS SI DEBEMOS ULTILIZAR EL MONTO QUE HAN MODIFICADO
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else

                    'PREMIO DE FORMADORES    "CEN,CJH"
                    'PREMIO DE AUXILIARES    "CAM"
                    If InStr(",CEN,CJH,CAM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                        ' Cp takes priority over Cc; with neither positive the Total is unchanged
                        ' before the cap is applied.
                        If gPARAMS02.PremioAsistenciaCp > 0 Then

                            .Total = SM * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)

                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    End If

                    If .Total >= LimiteExento Then
                        .Total = LimiteExento
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Alternate attendance award for SAK factor workers, computed daily from the wage, the
    ''' PremioAsistenciaSp factor and net days.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            With mCONCEPTOS
                ' Unlike most concepts here, Cap2 is checked before Cap1; Cap1 is used even when
                ' it is zero.
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else

                        .Item("41A").Total = .Item("41A").Cap1

                    End If
                Else
                    If mTRABAJADOR.TipoFactor.Trim = "SAK" Then
                        'Diariamente
                        .Item("41A").Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total)
                    End If
                End If
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Perfect attendance: only a captured Cap1 sets the amount; otherwise Total is kept. It is
    ''' fully taxable and not added to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            With mCONCEPTOS
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                End If
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Attendance award that also writes concept 40B with the same amount, overwriting whatever
    ''' p_40B_PREMIO_PUNTUALIDAD_A_ set if that ran earlier.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            Dim NETOD As Double
            With mCONCEPTOS
                ' When captured, Cap1 is a number of days multiplied by the daily wage.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' The automatic award applies only to company 002, factor category S, worker
                    ' types SNA or SPA, and departments 304 or 1022. Other workers keep the
                    ' existing 41C Total and 40B is not touched.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" _
                        And mTRABAJADOR.CategoriaFactor = "S" _
                        And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") _
                        And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                        .Item("41C").Total = mTRABAJADOR.SueldoDiario

                        ' Absences net of DIASO. Example: DAUS 2 and DIASO 2 give 0, so the day's
                        ' wage stands unless DIASR is nonzero.
                        NETOD = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total

                        If NETOD <> 0 Or mCONCEPTOS("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If

                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                ' The 41C amount reaches PGR1, but the copy placed in 40B is not added again.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Productivity award: takes captured Cap1, otherwise keeps Total. It adds to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sales productivity, the same pattern as 41D: captured Cap1, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'DECLARACION DE VARIABLES
            '[DECLARACION_DE_VARIABLES_PERCEPCIONES]
            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try

    End Function
#End Region

End Class
