' Computes payroll earnings for one worker, one concept code per method. Each method reads the
' captured values of its concept in mCONCEPTOS (Capturado, Cap1 to Cap3) or derives an amount from
' gPARAMS02, the worker's data and day counts. It writes Total and then splits it into Exento and
' Gravado. Several methods also add into the shared accumulators PGR1 or PGR2 with +=, so each
' should run once per calculation on a given collection, or those sums count the concept twice.
' Results go into the concept objects rather than being returned. A failure shows a message box
' and leaves the concept part-updated.
Option Strict Off
Option Explicit On

Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CLS_TABLAS
Imports LORVAVEX.ESPIRIT.CATALOGOS.PROCESOS


Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO
#Region "GRUPO DE PERCEPCIONES"
#Region "DETERMINA_GRAVADO"
#Region "MENSUALIZADO"
    ''' <summary>
    ''' Total is reset, so an uncaptured 27E gives zero; captured Cap1 is taken as the amount. All
    ''' of it is taxable and it is added to PGR1, e.g. Cap1 500 gives Total 500, PGR1 +500, Gravado
    ''' 500.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS

                    .Item("27E").Total = 0
                    If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1

                    ' PGR1 is cumulative across concepts; repeating this call on the same
                    ' collection adds 27E again.
                    .Item("PGR1").Total += .Item("27E").Total

                    .Item("27E").Exento = 0
                    .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 27E for concept 28: reset, captured Cap1 as the amount, added to PGR1, fully
    ''' taxable.
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS

                    .Item("28").Total = 0
                    If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1

                    .Item("PGR1").Total += .Item("28").Total

                    .Item("28").Exento = 0
                    .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 29 from captured Cap1 and marks it fully taxable, but adds nothing to PGR1.
    ''' p_29_OTRAS_PERCEPCIONES_ also writes concept 29 and does add it to PGR1, so when both run,
    ''' the later one decides Total.
    ''' </summary>
    Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS

                    .Item("29").Total = 0
                    If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1

                    .Item("29").Exento = 0
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 27E for concept 29B: reset, captured Cap1, added to PGR1, fully taxable.
    ''' </summary>
    Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS

                    .Item("29B").Total = 0
                    If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1

                    .Item("PGR1").Total += .Item("29B").Total

                    .Item("29B").Exento = 0
                    .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado and does not reset Total: the first nonzero of Cap1, Cap2, Cap3 wins. For
    ''' example, Cap1 0, Cap2 250, Cap3 900 gives 250. When all three are zero, Total keeps its
    ''' prior value, and that value is still added to PGR1.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch ex As Exception : MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Cap1 counts days paid at SueldoDiario, whether captured or not; a captured Cap2 is a direct
    ''' amount, used only when Cap1 is zero. The exempt part is 30 minimum wages less the exemption
    ''' already accumulated this year in mANUALES EX30. EX30 receives the exempt part, and only the
    ''' excess goes to PGR2.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gExento As Double
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' Example: SalarioMinimoZona 100 gives a ceiling of 3000. An annual EX30 of 1000
            ' leaves 2000 exempt.
            gExento = gPARAMS02.SalarioMinimoZona * 30
            ' Equality is tested on the text form of both Doubles. An accumulated amount equal to
            ' the ceiling gives 0, and one above it gives a negative value.
            If CStr(gExento) = CStr(mANUALES("EX30").AcumuladoAnual) Then gExento = 0 Else gExento -= mANUALES("EX30").AcumuladoAnual
            ' Any exhausted or negative remainder becomes 0.01, so at least one cent is always
            ' treated as exempt.
            gExento = IIf(gExento <= 0, 0.01, gExento)
            ' Example: Total 2500 over a remaining exemption of 2000 gives EX30 2000, PGR2 +500
            ' and Gravado 500. In the else branch everything is exempt and PGR2 gains 0.
            If mCONCEPTOS("30").Total > gExento Then
                mCONCEPTOS("EX30").Total = gExento
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total

                mCONCEPTOS("30").Exento = gExento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total

                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception : MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, a captured Cap1 here is the amount itself. Otherwise the yearly
    ''' aguinaldo days for the worker type and seniority are turned into a daily fraction, which is
    ''' stored back into Cap1. That fraction is multiplied by paid days and SueldoDiario. The exempt
    ''' limit is a flat 30 minimum wages with no annual accumulation, and PGR2 is not touched.
    ''' </summary>
    Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    Dim y As Integer
                    Dim i_bono2 As Integer = 0
                    Dim por_diasaguinald As Double
                    Dim dias_aguinaldo As Integer
                    Dim i_dias_mes As Integer
                    Dim dt_tabla As DataRow()

                    Dim smc As Double = gPARAMS02.SalarioMinimoZona
                    Dim limite_exento As Double = smc * 30

                    With mPERIODO
                        ' Inside the innermost With, .FechaInicial, .Categoria and .isMesFin
                        ' resolve against mPERIODO, not the worker.
                        i_dias_mes = Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                        If mCONCEPTOS("30").Capturado Then

                            mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1

                            ' A Total equal to the limit falls to the else branch, which gives the
                            ' same split: Exento equal to the limit and Gravado 0.
                            If limite_exento > mCONCEPTOS("30").Total Then
                                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                                mCONCEPTOS("30").Gravado = 0
                            Else
                                mCONCEPTOS("30").Exento = limite_exento
                                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - limite_exento
                            End If
                            ' EX30 mirrors the exempt part so later steps can read it as a concept
                            ' total.
                            mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Exento
                        Else
                            i_bono2 = 0
                            ' One extra paid day is added only when all of these hold: the month
                            ' has 31 days, the period category starts with Q, the period closes
                            ' the month, the worker type starts with C, and PagoConfianza is set.
                            If (i_dias_mes = 31) And _
                              (Mid(.Categoria, 1, 1) = "Q") And _
                              (.isMesFin) And _
                              (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And (gPARAMS02.PagoConfianza) Then
                                i_bono2 = 1
                            End If
                            ' DateDiff by year counts calendar-year boundaries crossed, not
                            ' completed years. A December hire with a period ending the next
                            ' January gives 1, so y is 2.
                            y = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            ' Single quotes in the worker type are doubled for the DataTable
                            ' filter syntax. Seniority is compared as a quoted string.
                            dt_tabla = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & y & "'")

                            ' With no matching row, por_diasaguinald stays 0, so Total, Exento and
                            ' Gravado all become 0.
                            If dt_tabla.Length > 0 Then
                                dias_aguinaldo = CInt(dt_tabla(0).Item("dias_aguinaldo"))
                                ' Example: 15 aguinaldo days give 15 / 365, about 0.0411 per day.
                                por_diasaguinald = dias_aguinaldo / 365
                            End If

                            mCONCEPTOS("30").Cap1 = por_diasaguinald
                            ' Example: 0.0411 times (DNOM 15 + DPEND 0 + bonus 1) times
                            ' SueldoDiario 200 gives about 131.51.
                            mCONCEPTOS("30").Total = por_diasaguinald * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + i_bono2) * mTRABAJADOR.SueldoDiario

                            If limite_exento > mCONCEPTOS("30").Total Then
                                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                                mCONCEPTOS("30").Gravado = 0
                            Else
                                mCONCEPTOS("30").Exento = limite_exento
                                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - limite_exento
                            End If
                            mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Exento
                        End If


                    End With

                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, the first nonzero of Cap1 to Cap3 is used, or 0 if all are zero. When not
    ''' captured, Total keeps whatever it already held. The exemption is 15 times the minimum wage
    ''' from GetSalarioMinimo_, and only the excess goes to PGR2.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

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

                        ' Example: a minimum wage of 100 gives 1500 exempt. Total 2000 then gives
                        ' EX31 1500, PGR2 +500 and Gravado 500.
                        Dim gExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If .Item("31").Total > gExento Then
                            .Item("EX31").Total = gExento
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                            .Item("31").Exento = gExento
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
        Catch ex As Exception : MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' There is no reset: an uncaptured 31A keeps its prior Total, which is still added to PGR1 and
    ''' treated as fully taxable.
    ''' </summary>
    Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception : MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, the first nonzero of Cap1 or Cap2 is used, or 0 otherwise. Unlike 30 and 31,
    ''' the whole Total goes to PGR2 and all of it is taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception : MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DEDUCCIONES"
    ''' <summary>
    ''' A captured value is taken as the first nonzero Cap. Otherwise the amount depends on
    ''' CategoriaFactor C versus the rest. A percentage parameter scales SalarioMinimoDf by worked
    ''' days (DVIG minus DAUS plus DPEND); a fixed parameter is used directly, or prorated per 15
    ''' days. Only calculated amounts are capped, the result is fully taxable, and PGR1 is not
    ''' touched.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                                   , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                Dim smd As Double = gPARAMS02.SalarioMinimoDf
                Dim smc As Double = gPARAMS02.SalarioMinimoZona

                Dim gAux1 As Double = mCONCEPTOS.Item("DNOM").Total
                ' Although named as an exemption, this is the ceiling for the calculated premium:
                ' SalarioMinimoDf times DNOM. Exento is always set to 0 below.
                Dim gExento As Double = smd * gAux1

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
                        ' If neither parameter of the matching group is positive, Total keeps its
                        ' prior value before the cap is applied.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' Example: smd 100, Cp 0.1, DVIG 15, DAUS 1, DPEND 0 gives 100
                                ' times 0.1 times 14 = 140.
                                .Total = smd * _
                                                             gPARAMS02.PremioPuntualidadCp * _
                                                             (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = smd * _
                                                 gPARAMS02.PremioPuntualidadSp * _
                                                 (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Example: Sc 300 over 14 worked days gives 300 / 15 times 14 =
                                ' 280.
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * _
                                                 (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If
                        End If


                        ' Example: DNOM 15 with smd 100 caps the calculated premium at 1500.
                        If (.Total >= gExento) Then .Total = gExento
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 is used directly. Otherwise fixed amounts are set by company and job-code
    ''' prefix. Absences beyond DIAST cancel the premium for company 001 jobs only. If no rule
    ''' matches, Total keeps its prior value. The result is added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                                   , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    Dim faltas As Double
                    If mCONCEPTOS("40B").Capturado Then
                        mCONCEPTOS("40B").Total = mCONCEPTOS("40B").Cap1
                    Else
                        ' Absences are DAUS minus DIAST, floored at zero. For example, DAUS 2 and
                        ' DIAST 3 gives 0.
                        faltas = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIAST").Total
                        faltas = IIf(faltas < 0, 0, faltas)

                        ' The prefixes 188, 187 and 32 cannot overlap, so at most one of these
                        ' three amounts applies.
                        If (.ClaveCompania.Trim = "001") And _
                            (Mid(.ClavePuesto.Trim, 1, 3) = "188") Then
                            mCONCEPTOS("40B").Total = 300
                        End If
                        If (.ClaveCompania.Trim = "001") And _
                            (Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            mCONCEPTOS("40B").Total = 200
                        End If
                        If (.ClaveCompania.Trim = "001") And _
                            (Mid(.ClavePuesto.Trim, 1, 2) = "32") Then
                            mCONCEPTOS("40B").Total = 200
                        End If
                        ' This runs after the amounts are set, so any absence clears them.
                        ' Example: a 187 job with 1 absence gets 0 instead of 200.
                        If (.ClaveCompania.Trim = "001") And _
                            ((Mid(.ClavePuesto.Trim, 1, 3) = "188") Or (Mid(.ClavePuesto.Trim, 1, 2) = "32") Or (Mid(.ClavePuesto.Trim, 1, 3) = "187")) Then
                            If faltas > 0 Then mCONCEPTOS("40B").Total = 0
                        End If

                        ' Company 005, branch 012, job 188 gets 100 regardless of absences, since
                        ' this rule comes after the absence check.
                        If (.ClaveCompania.Trim = "005") And _
                            (.ClaveSucursal.Trim = "012") And _
                            (Mid(.ClavePuesto.Trim, 1, 3) = "188") Then
                            mCONCEPTOS("40B").Total = 100
                        End If
                    End If

                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("40B").Total

                    mCONCEPTOS("40B").Exento = 0
                    mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento
                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This follows p_40_PremioPuntualidad with the PremioAsistencia parameters, capped at
    ''' SalarioMinimoDf times DNOM. For non-C workers, however, the fixed Sc amount is checked
    ''' before the percentage Sp, the reverse of the puntualidad order.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                                   , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                Dim smd As Double = gPARAMS02.SalarioMinimoDf
                Dim smc As Double = gPARAMS02.SalarioMinimoZona

                Dim gAux1 As Double = mCONCEPTOS.Item("DNOM").Total
                Dim gExento As Double = smd * gAux1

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
                                .Total = smd * _
                                                         gPARAMS02.PremioAsistenciaCp * _
                                                         (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                ' Example: Sc 300 with DVIG 15, DAUS 0, DPEND 0 gives 300 / 15
                                ' times 15 = 300, before the cap.
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * _
                                                         (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = smd * _
                                                         gPARAMS02.PremioAsistenciaSp * _
                                                         (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If
                        End If

                        ' Only the calculated path is capped; captured amounts pass through
                        ' unchanged and are fully taxable.
                        If (.Total >= gExento) Then .Total = gExento
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With
        Catch ex As Exception : MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
