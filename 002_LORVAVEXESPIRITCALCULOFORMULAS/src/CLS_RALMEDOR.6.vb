' Computes one employee's payroll concept totals for a period. Each method reads and writes
' entries of the shared concept collection, keyed by short codes such as "65E", "DVIG" or "TOTA".
' Deduction methods copy a captured amount into Total. Day-count methods derive vacation,
' paternity, worked, absence, rest and disability days from captured values or employee data. The
' closing methods cut net pay to whole units, move the fraction into AJUS or REDO and add it to
' DEDU. The methods share data only through the collection, so DVAC and DPXP must be filled before
' DVIG, and DVIG before DAUS, DINCAP and c_49_PREVISION_SOCIAL_ read it.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CENTRALIZADO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.FORMULAS
Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the 65E Total to the first non-zero of Cap1, Cap2 and Cap3, in that order. For example,
    ''' Cap1 0, Cap2 120 and Cap3 50 gives 120. When all three are zero, Total keeps whatever value
    ''' it already had; it is not reset to zero. The result lives only in the collection, because
    ''' the function never sets a return value.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With
        Catch ex As Exception
            ' Any exception, such as a failed item lookup, is only shown to the user, so the
            ' payroll run carries on with this concept's Total unchanged.
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-non-zero rule as d_65E_OTRAS_DEDUCCIONES_, applied to concept 65F.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-non-zero capture rule on concept 65G; Total is left alone when every
    ''' capture is zero.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero capture rule on concept 65H.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Differs from the Cap1/Cap2/Cap3 pattern. Only Cap1 counts, and only when 65I is marked as
    ''' captured, in which case a zero Cap1 clears Total to 0. When 65I is not captured, Total is
    ''' left untouched.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        ' An explicit zero here means a captured-but-empty entry wipes out any
                        ' earlier Total instead of keeping it.
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same captured-only, Cap1-only rule as d_65I_CxC_HERRAMIENTAS_TRAB_, applied to
    ''' concept 65J.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero capture rule on concept 66A.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero capture rule on concept 66B.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero capture rule on concept 66C.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-non-zero capture rule to concept 67. Because any non-zero value is
    ''' accepted, a negative capture passes straight into Total.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero capture rule on concept 68.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero capture rule on concept 69.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices unworked hours for concept 79 when it is captured. Cap1 is read as a number of hours
    ''' and Cap2 as a ready-made amount; Cap1 wins when both are set.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                With .Item("79")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            ' The hourly rate is the daily wage over an 8-hour day. For example, a
                            ' daily wage of 400 and Cap1 of 3 hours gives 400 / 8 * 3 = 150.
                            .Total = mTRABAJADOR.SueldoDiario / 8 * .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            ' A captured entry with both Cap1 and Cap2 at zero resets Total, while
                            ' an uncaptured entry keeps its previous Total.
                            .Total = 0
                        End If
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Drops the fractional part of the net pay and records it as AJUS, first adding any
    ''' carried-over AJUSTE_anterior. TOTA is the net amount for cash payment and CHEQ for any other
    ''' payment type.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lTOTAL_TRUNCADO As Integer

                ' The payment type is trimmed and upper-cased, so " efectivo" also matches. Any
                ' other value, including empty, takes the CHEQ branch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Decimal.Truncate cuts toward zero. For example, TOTA 1234.56 plus
                    ' AJUSTE_anterior 0.30 gives 1234.86, which truncates to 1234, so AJUS becomes
                    ' 0.86. A negative sum such as -5.4 truncates to -5, leaving AJUS at -0.4.
                    ' Storing the result in an Integer means amounts outside the Integer range
                    ' raise an overflow, which the handler below catches.
                    lTOTAL_TRUNCADO = Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - lTOTAL_TRUNCADO
                    .Item("TOTA").Total = lTOTAL_TRUNCADO
                    ' Adding AJUS to DEDU keeps total deductions in step with the amount removed
                    ' from the net pay.
                    .Item("DEDU").Total += .Item("AJUS").Total

                Else

                    lTOTAL_TRUNCADO = Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - lTOTAL_TRUNCADO
                    .Item("CHEQ").Total = lTOTAL_TRUNCADO
                    .Item("DEDU").Total += .Item("AJUS").Total

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash payment only, rounds TOTA to the nearest whole unit and records the difference as
    ''' REDO. If d_AJUS_AJUSTES_ has already truncated TOTA, the rounding changes nothing here and
    ''' REDO becomes 0.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim REDONDEO As Double
                Dim TOTAL_ As Double


                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Math.Round with zero decimals rounds midpoints to the even neighbour. For
                    ' example, 1234.50 gives 1234 with REDO 0.50, and 1235.50 gives 1236 with REDO
                    ' -0.50. Likewise, 1234.37 gives 1234 with REDO 0.37.
                    TOTAL_ = Math.Round(.Item("TOTA").Total, 0)
                    REDONDEO = .Item("TOTA").Total - TOTAL_
                    ' Rounding the difference to two decimals strips binary floating-point residue
                    ' from the subtraction.
                    REDONDEO = Math.Round(REDONDEO, 2)
                    .Item("REDO").Total = REDONDEO
                    .Item("TOTA").Total = TOTAL_

                    ' DEDU absorbs REDO, which may be negative when TOTA was rounded up, so
                    ' deductions and the rounded net stay consistent.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the configured social-welfare concepts into concept 49 and splits it into exempt and
    ''' taxable parts. The exempt part is capped at the minimum wage times the days counted.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DIAS As Integer
                        Dim concept As Object
                        Dim EXENTO As Double
                        Dim GRAVADO As Double
                        Dim SALARIO_MINIMO As Double
                        ' Needs DVIG, DVAC and DPEND to be final already, so this must run after
                        ' the day-count methods.
                        DIAS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                        SALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        GRAVADO = SALARIO_MINIMO * DIAS
                        ' The cap is cut to whole units. For example, a minimum wage of 248.93
                        ' over 15 days gives 3733.95, which becomes 3733.
                        GRAVADO = Decimal.Truncate(GRAVADO)

                        Dim CPSs As String
                        CPSs = gPARAMS02.ConceptosPrevisionSocial


                        ' Each key of gPARAMS02.ConceptosPrevisionSocial, separated by commas,
                        ' semicolons, bars or spaces, is looked up whole as its own concept key.
                        For Each concept In CPSs.Split(New Char() {","c, ";"c, "|"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
                            ' The += adds onto whatever 49 already holds, so calling this twice in
                            ' one run counts the listed concepts twice. An empty list leaves 49 at
                            ' its prior total.
                            .Item("49").Total += .Item(CStr(concept).Trim).Total
                        Next

                        ' Exempt is the smaller of the concept-49 total and the cap. For example,
                        ' a total of 5000 against a cap of 3733 gives 3733 exempt and adds 1267 to
                        ' PGR1, while a total of 2000 is entirely exempt.
                        EXENTO = IIf(.Item("49").Total <= GRAVADO, .Item("49").Total, GRAVADO)
                        .Item("EX49").Total = EXENTO
                        .Item("EXEN").Total += .Item("EX49").Total

                        ' PGR1 collects only the amount above the cap, which is always zero or
                        ' more because EX49 never exceeds 49's total.
                        .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                        .Item("49").Exento = EXENTO
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DVAC before c_DVIG_DiasTrabajados subtracts it. A captured non-zero Cap1 wins;
    ''' otherwise the employee's DiasVacaciones is used.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DIAS_VACACIONES As Integer = 0

                        If .Item("DVAC").Capturado Then
                            ' A captured entry with Cap1 zero leaves Total as it was and does not
                            ' fall back to the employee figure.
                            If .Item("DVAC").Cap1 <> 0 Then .Item("DVAC").Total = .Item("DVAC").Cap1
                        Else
                            DIAS_VACACIONES = mTRABAJADOR.DiasVacaciones
                            ' Zero or negative employee vacation days leave DVAC's Total unchanged
                            ' instead of writing the value.
                            If DIAS_VACACIONES > 0 Then
                                .Item("DVAC").Total = DIAS_VACACIONES
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DPXP with paternity-leave days, which c_DVIG_DiasTrabajados later subtracts from
    ''' worked days. A captured value is taken as-is, even zero. Otherwise each matching absence row
    ''' of type PP within the date window counts as one day. The method is Overridable, so a derived
    ''' form may replace this rule.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim NDIAS As Int32 = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else


                            Dim Fecha_Inicio As DateTime
                            Dim Fecha_Final As DateTime

                            ' With TipoCorteAusentismo "A", the window is the absence cut-off
                            ' range; any other setting uses the payroll period's own dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Fecha_Inicio = .FechaCorteInicial
                                Fecha_Final = .FechaCorteFinal
                            Else
                                Fecha_Inicio = .FechaInicial
                                Fecha_Final = .FechaFinal
                            End If

                            ' An employee whose last movement falls inside the window is counted
                            ' only from that date onward.
                            If mTRABAJADOR.FechaUltimoMov >= Fecha_Inicio And mTRABAJADOR.FechaUltimoMov <= Fecha_Final Then
                                Fecha_Inicio = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Single quotes in the employee key are doubled so the
                            ' DataTable.Select filter expression stays well formed.
                            Dim Filter As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & _
                                        Format(Fecha_Inicio, "dd/MM/yyyy") & "' and fha194<='" & _
                                        Format(Fecha_Final, "dd/MM/yyyy") & "') and (tipo ='PP')"

                            Dim ROWS() As DataRow = gdtAUSENTISMOSc.Select(Filter)
                            NDIAS = ROWS.Length
                            ' The count goes to Cap1 as well as Total, so the computed value is
                            ' kept alongside the total.
                            mCONCEPTOS.Item("DPXP").Cap1 = NDIAS
                            mCONCEPTOS.Item("DPXP").Total = NDIAS
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVIG, the days worked, and needs DVAC and DPXP to be final already. The order of
    ''' precedence is a captured DVIG, then concept 50 being captured, then the employee's days
    ''' minus vacation and paternity days.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DIAS_TRABAJADOS As Integer = 0

                        'PAGO DÍAS TRABAJADOR
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            ' A captured entry, or any non-zero Cap1, is taken as the final day
                            ' count even when it is zero.
                            .Item("DVIG").Total = .Item("DVIG").Cap1

                            'Cuando Trabajadores realizan la misma actividad que un supervisor o líder
                            'ASÍ SE MIDEN LOS DÍAS
                        ElseIf .Item("50").Capturado Then 'Precio por día
                            ' When concept 50, a price per day, is captured, the days are fixed at
                            ' 15 whatever the period length.
                            .Item("DVIG").Total = 15
                        Else
                            'PREGUNTA SI EL PAGO DEL TRABAJADOR ES EN BASE AL TRABAJO DE 15 DIAS POR QUINCENA
                            If gPARAMS02.PagoConfianza Then

                                If (mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        ' Every remaining branch computes the same difference. For
                                        ' example, 15 days worked minus 3 of vacation and 2 of
                                        ' paternity gives 10.
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                    Else
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                    End If

                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                            End If

                        End If
                        ' Negative results are floored at zero. For example, 15 - 10 - 7 = -2
                        ' becomes 0.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DAUS, the absence days. When DAUS is captured, the captured days plus the employee's
    ''' own absences are counted, but only the captured part is taken off DVIG, so this must run
    ''' after c_DVIG_DiasTrabajados.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        ' For example, Cap1 of 2 and DiasAusentismo of 1 gives DAUS 3 and lowers
                        ' DVIG from 15 to 13. No zero floor is applied to DVIG after this
                        ' subtraction.
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total -= .Item("DAUS").Cap1
                    Else
                        ' Uncaptured absences come only from employee data and do not touch DVIG
                        ' here.
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the employee's rest days into DDESC, overwriting any captured value.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DINCAP, the disability days. A captured or non-zero Cap1 both becomes the total and is
    ''' taken off DVIG; otherwise the employee's DiasIncapacidad is used and DVIG is left alone.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    ' Like c_DAUS_DiasAusentismos, this must follow c_DVIG_DiasTrabajados, and
                    ' DVIG can drop below zero here since no floor follows.
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

End Class
