' Payroll concept formulas for a partial class implementing I_FORMULARIO. Each method looks up one
' or more concepts by code in the CLS_COLLECTION_CONCEPTOS it receives and writes their Total, and
' sometimes Cap1, Exento or Gravado. Results travel back through those shared concept objects,
' since none of these Functions returns a value. Most deductions copy a captured amount from Cap1,
' Cap2 or Cap3; a few scale it by the worker's daily salary or by a minimum wage read from
' gPARAMS02. The rounding methods rewrite the net in TOTA or CHEQ and push the leftover into DEDU,
' so they rely on those totals being computed first, and c_49_PREVISION_SOCIAL_ likewise reads the
' day totals DVIG, DVAC and DPEND. Each method catches any exception and shows it in a message box
' instead of rethrowing, so anything already written stays in place.
Imports LORVAVEX.MOD_TABLAS
Imports LORVAVEX.MOD_PROCESOS
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO

#Region " DESCUENTOS "
    ''' <summary>
    ''' Acts only when the concept is marked Capturado. Both branches end with Total equal to Cap1,
    ''' because a zero Cap1 gives 0 either way. When nothing was captured, Total keeps whatever
    ''' value it already had.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is shown to the user and swallowed, so the caller carries on with the
            ' concept's Total unchanged or partly written.
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim T = mTRABAJADOR
                Dim P = mPERIODO
                ' A capture takes precedence over the computed charge even when Cap1 is zero, in
                ' which case the deduction is set to 0.
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    Dim SDF = gPARAMS02.SalarioMinimoDf
                    ' Without a capture, the charge is 20% of gPARAMS02.SalarioMinimoDf for each
                    ' period day, for example 100 × 0.2 × 7 days = 140. It applies only to workers
                    ' whose Referencia is not blank; a blank Referencia leaves Total untouched,
                    ' and a Nothing Referencia makes Trim throw, which ends in the message box.
                    If T.Referencia.Trim <> "" Then .Item("65").Total = SDF * 0.2 * P.Dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only rule as d_64A_CAJA_DE_AHORRO_DIC_, applied to concept 65A: Total becomes
    ''' Cap1 when captured and is left alone otherwise.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capturado is not checked here. The first non-zero of Cap1, Cap2 and Cap3, in that order,
    ''' becomes Total, so Cap1 = 50 with Cap2 = 80 gives 50. When all three are zero, Total is left
    ''' as it was. The deduction methods that follow use this same priority for their own codes.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is read as a number of days and paid at the worker's SueldoDiario, so 3 days × 250 =
    ''' 750. Cap2 and Cap3 are taken as ready amounts, and the first non-zero field decides which
    ''' one applies.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim T = mTRABAJADOR
                If .Item("65C").Cap1 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap1 * T.SueldoDiario
                ElseIf .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-only rule for concept 65I: Total becomes Cap1 when captured and otherwise keeps its
    ''' prior value.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-only rule for concept 65J, identical in effect to 65I above.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 67 uses the same Cap1, Cap2, Cap3 priority, so a captured adjustment is copied
    ''' straight into Total.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region

#Region " Horas extras No laboradas "
    ''' <summary>
    ''' Prices hours not worked from the captured fields of concept 79.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas( _
                                                     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                    )
        Try
            Dim C As CLS_CONCEPTO
            C = mCONCEPTOS.Item("79")
            ' Only a captured concept is computed; otherwise Total keeps its prior value. When
            ' Cap1 is zero, Cap2 is used as a direct amount, and with both zero the deduction is
            ' cleared to 0.
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    ' Cap1 is taken as hours, each priced at one eighth of the daily salary:
                    ' SueldoDiario 400 and Cap1 = 2 give 400 / 8 × 2 = 100.
                    C.Total = mTRABAJADOR.SueldoDiario / 8 * C.Cap1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        C.Total = 0
                    End If
                End If
                Exit Function
            End If
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " REDONDEO DE SUELDO NETO "
    ''' <summary>
    ''' Carries cents from one payroll to the next. The net plus the worker's AJUSTE_anterior is cut
    ''' to a whole number, and the fraction cut off becomes the AJUS deduction.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' TipoPago is compared trimmed and upper-cased, so " efectivo " counts as cash.
                ' Cash workers have TOTA adjusted; every other payment type has CHEQ adjusted.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim Entero As Int32
                    ' Decimal.Truncate drops the fraction toward zero. TOTA 1234.56 plus
                    ' AJUSTE_anterior 0.30 gives 1234.86, so Entero = 1234, while a negative sum
                    ' such as -10.4 gives -10. A sum beyond the Int32 range throws and lands in
                    ' the message box.
                    Entero = Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                    ' AJUS receives the remainder, 1234.86 - 1234 = 0.86 in the example. The
                    ' remainder lies strictly between -1 and 1 and takes the sign of the sum.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - Entero
                    .Item("TOTA").Total = Entero
                    ' AJUS is a deduction concept, so it is added to DEDU. The previous leftover is
                    ' paid within the truncated net and is not part of the gross.
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                Else
                    Dim Entero As Int32
                    ' The non-cash branch applies the same truncation to CHEQ, so TOTA keeps its
                    ' fractional value for these workers.
                    Entero = Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - Entero
                    .Item("CHEQ").Total = Entero
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds TOTA to the nearest whole unit for cash payments only, records the difference as REDO
    ''' and adds it into DEDU. Other payment types are left untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to even: 1234.60 becomes 1235 and
                    ' 1234.50 becomes 1234.
                    Dim Entero As Double = Math.Round(.Item("TOTA").Total, 0)
                    Dim Decimales As Double = .Item("TOTA").Total - Entero
                    ' Decimales is the signed difference TOTA minus Entero, so rounding up gives a
                    ' negative REDO (1234.60 - 1235 = -0.40) that lowers DEDU. Rounding to two
                    ' places removes floating-point noise left by the subtraction.
                    Decimales = Math.Round(Decimales, 2)
                    .Item("REDO").Total = Decimales
                    .Item("TOTA").Total = Entero
                    ' If d_AJUS_AJUSTES_ has already truncated TOTA to a whole number, the
                    ' difference here is 0 and DEDU does not change.
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " PREVISIONES SOCIALES "
    ''' <summary>
    ''' Adds the concepts listed in gPARAMS02.ConceptosPrevisionSocial into concept 49. It then
    ''' splits that total into an exempt part, capped at a minimum-wage-times-days ceiling, and a
    ''' remainder.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T = mTRABAJADOR
            Dim P = mPERIODO
            Dim SBC As Int32
            Dim SA As Double
            Dim LimiteEx As Double
            With mCONCEPTOS
                ' SBC counts days as DVIG + DVAC + DPEND. Storing the sum in an Int32 rounds any
                ' fractional day to the nearest whole number, with halves going to even.
                SBC = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                SA = GetSalarioMinimo_(T, P)
                LimiteEx = SA * SBC
                ' The exempt ceiling is the value from GetSalarioMinimo_ times the day count,
                ' truncated; for example 200 × 15 = 3000.
                LimiteEx = Decimal.Truncate(LimiteEx)
                ' Each listed code's Total is added onto concept 49's existing Total, which is not
                ' reset here. Those concepts therefore need to hold their amounts for the period
                ' before this runs.
                For Each Concepto As Object In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(Concepto).Total
                Next
                Dim CTE As Double
                ' IIf picks the smaller of the accumulated 49 and the ceiling. With 3500 against
                ' 3000 the exempt part is 3000; with 2000 it is the full 2000.
                CTE = IIf(.Item("49").Total <= LimiteEx, .Item("49").Total, LimiteEx)
                .Item("EX49").Total = CTE
                .Item("EXEN").Total += .Item("EX49").Total
                ' The excess over the ceiling, 500 in the first example, is added to PGR1, while
                ' the exempt part goes to EX49 and EXEN. Exento and Gravado on concept 49 record
                ' the same split.
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                .Item("49").Exento = CTE
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Sets the vacation day total DVAC, which c_49_PREVISION_SOCIAL_ later reads as part of its
    ''' day count.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                             , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim valor As Integer = 0
            Dim dias As Integer
            Dim P = mPERIODO
            Dim T = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DVAC").Capturado Then
                    ' A captured non-zero Cap1 is used. A captured zero leaves Total as it was
                    ' rather than clearing it.
                    If .Item("DVAC").Cap1 <> 0 Then .Item("DVAC").Total = .Item("DVAC").Cap1
                Else
                    ' Without a capture, the worker's DiasVacaciones is used only when positive;
                    ' zero or negative values leave Total unchanged.
                    dias = T.DiasVacaciones
                    If dias > 0 Then .Item("DVAC").Total = dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace this count. It counts absence rows of type PP
    ''' for the worker inside the cut window, and each matching row counts as one day.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T = mTRABAJADOR
            Dim C = mCONCEPTOS
            Dim P = mPERIODO
            Dim Vl = 0
            ' A captured value is copied as is, including zero, and no rows are searched.
            If C.Item("DPXP").Capturado Then
                C.Item("DPXP").Total = C.Item("DPXP").Cap1
            Else
                Dim FI, FF As Date
                ' TipoCorteAusentismo "A" selects the period's cut dates; any other value uses the
                ' period's start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FI = P.FechaCorteInicial
                    FF = P.FechaCorteFinal
                Else
                    FI = P.FechaInicial
                    FF = P.FechaFinal
                End If
                ' If the worker's last movement falls inside the window, counting starts from that
                ' date. With a window from the 1st to the 15th and a movement on the 10th, only
                ' rows dated from the 10th to the 15th match.
                If T.FechaUltimoMov >= FI And T.FechaUltimoMov <= FF Then FI = T.FechaUltimoMov
                Dim CadenaBusqueda As String
                ' The filter is a DataTable expression. The worker key has its single quotes
                ' doubled so it stays one literal, and the bounds on fha194 are written as
                ' dd/MM/yyyy text.
                CadenaBusqueda = "(cve146='" & T.Clave.Trim.Replace("'", "''") & "') and " _
               & "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and " _
               & "(tipo ='PP')"
                Dim Vr() As DataRow
                Vr = gdtAUSENTISMOSc.Select(CadenaBusqueda)
                ' The number of matching rows becomes both Cap1 and Total, so three PP rows in the
                ' window give 3 days, and no rows give 0.
                Vl = Vr.Length
                C.Item("DPXP").Cap1 = Vl
                C.Item("DPXP").Total = Vl
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

End Class
