' Computes payroll concept totals for one worker in one period by reading and writing entries of
' the concept collection passed in, keyed by concept code. Deductions mostly copy captured amounts
' (Cap1, Cap2, Cap3) into Total, or derive them from the daily salary, parameters in gPARAMS02, or
' rows of global DataTables. The day-count routines filter global absence and incapacity tables
' over a date window. Several routines read totals filled elsewhere (PERC, DVIG, TOTA, CHEQ, DEDU,
' 56), so they must run after those concepts are set. The rounding routines rewrite TOTA or CHEQ
' and DEDU, so they belong after net pay is settled. Results live only in the collection: each
' function returns Nothing, and any exception goes to a message box, leaving already-written
' totals in place.
Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Builds concept 59 from the captured amounts when present; otherwise it counts attendance
    ''' days from other concept totals and multiplies them by gPARAMS02.Alimentos.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim x_aa As Double
        Dim x_Concepto As String
        Dim i_Salario_minimo As Double
        Dim i_DECODR_N As Double
        Dim r() As DataRow

        Try
            With mCONCEPTOS
                i_Salario_minimo = gPARAMS02.SalarioMinimoDf
                i_DECODR_N = i_Salario_minimo * 2 * 1.2

                ' Total is reset first so every branch that assigns nothing ends at 0. This covers
                ' a captured Cap2 while DescuentoComedor is True, and an uncaptured worker who
                ' fails the eligibility test.
                .Item("59").Total = 0

                ' hay una captura defiendo un importe

                If .Item("59").Capturado Then

                    ' A nonzero captured Cap1 is a fixed amount and takes precedence. Cap2 is
                    ' treated as a count multiplied by Alimentos, so Cap2 = 3 with Alimentos = 25
                    ' gives 75.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else

                        If .Item("59").Cap2 <> 0 Then
                            If gPARAMS02.DescuentoComedor = False Then
                                .Item("59").Total = (.Item("59").Cap2 * gPARAMS02.Alimentos)
                            End If
                        Else
                            .Item("59").Total = 0
                        End If

                    End If

                Else
                    x_Concepto = ""

                    ' Looks up the worker's extra-data row. Single quotes in the key are doubled
                    ' so they cannot end the string literal inside the Select filter.
                    r = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                    ' Only the first matching row is used. A missing row or a DBNull value leaves
                    ' x_Concepto empty, which does not count as opting out.
                    If r.Length > 0 Then x_Concepto = IIf(IsDBNull(r(0)("uso_comedor")) = False, r(0)("uso_comedor"), "")

                    ' Charged only when the parameter enables the discount, the worker has a
                    ' positive PERC total, and uso_comedor, trimmed and upper-cased, does not
                    ' start with N. Mid on an empty string yields an empty string, so blanks pass.
                    If gPARAMS02.DescuentoComedor = True And .Item("PERC").Total > 0 And Mid(x_Concepto.Trim.ToUpper, 1, 1) <> "N" Then
                        ' Days are DVIG + DPEND + SEPD minus DAUS, and the next lines floor the
                        ' result at 0.
                        x_aa = .Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total
                        x_aa = x_aa - .Item("DAUS").Total
                        x_aa = IIf(x_aa < 0, 0, x_aa)

                        ' Payroll types 1 and 2 subtract 1 and 2 days; any other type subtracts
                        ' nothing. Example: DVIG 7, DPEND 0, SEPD 0, DAUS 2 gives 5, and type 1
                        ' makes it 4, so Total = 4 * Alimentos.
                        Select Case mPERIODO.TipoNomina
                            Case 1
                                x_aa = x_aa - 1
                            Case 2
                                x_aa = x_aa - 2
                        End Select

                        ' A count at or below zero after the type adjustment yields 0 instead of a
                        ' negative charge.
                        .Item("59").Total = IIf(x_aa > 0, (gPARAMS02.Alimentos * x_aa), 0)
                    End If

                End If

            End With
        Catch ex As Exception
            ' The exception is shown and swallowed; the earlier reset of Total to 0 stays in the
            ' collection.
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    '''''DESUCENTO MONTE DE PIEDAD


    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS
                ' mandamos a 0 ( cero )
                .Item("60A").Total = 0

                ' Concept 60A is always reset to 0 and replaced only by a nonzero captured Cap1.
                ' An uncaptured concept therefore always ends at 0.
                If .Item("60A").Capturado = True Then ' si la capturaron 

                    If .Item("60A").Cap1 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        .Item("60A").Total = 0
                    End If

                Else
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 acts as a day count at SueldoDiario plus a flat Cap2, so 300 * 2 + 50 = 650. The
    ''' Capturado flag is not checked.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' los dias por el sueldo diario, mas el importe neto
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function


    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The first nonzero value among Cap1, Cap2 and Cap3 becomes the total. When all
                ' three are zero, Total is not touched and keeps whatever value it already held.
                If Not .Item("65").Cap1 = 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf Not .Item("65").Cap2 = 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf Not .Item("65").Cap3 = 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_Descuento_Tintoreria_ _
            (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object


        Try
            With mCONCEPTOS
                ' Only captured entries are processed. An uncaptured 65A keeps its prior Total,
                ' while a captured one with Cap1 = 0 is set to 0.
                If .Item("65A").Capturado = True Then ' si la capturaron 
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Cap1 days at SueldoDiario plus the flat Cap2; for example 2 days at 200 plus 30
                ' gives 430.
                .Item("65B").Total = (.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("65B").Cap2

            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Cap1 is copied as is, with no Capturado check and no reset, so Total always
                ' equals whatever Cap1 holds.
                .Item("65C").Total = .Item("65C").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Same direct copy of Cap1 into Total as concept 65C.
                .Item("65E").Total = .Item("65E").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function


    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim x_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim x_anuales As CLS_COLLECTION_CONCEPTOS
        Dim x_Periodo As CLS_PERIODO
        Dim x_Trabajador As CLS_TRABAJADORc
        Try
            x_Trabajador = mTRABAJADOR
            x_Periodo = mPERIODO
            x_Conceptos = mCONCEPTOS
            x_anuales = mANUALES

            ' The branch depends on concept 56 already having a nonzero total, so concept 56 must
            ' be computed before this runs.
            If x_Conceptos("56").Total <> 0 Then

                If x_Conceptos("66").Capturado Then
                    ' The captured Cap1 of 66, or gPARAMS02.PolizaSeguroInfonavit when 66 is not
                    ' captured, is added into concept 56's total. Calling this twice adds the
                    ' amount twice.
                    x_Conceptos("56").Total = x_Conceptos("56").Total + x_Conceptos("66").Cap1
                Else
                    x_Conceptos("56").Total = x_Conceptos("56").Total + gPARAMS02.PolizaSeguroInfonavit
                End If

            Else
                ' With no concept-56 amount, concept 66 is forced to 0 and concept 56 is left as
                ' is.
                x_Conceptos("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Direct copy of Cap1 with no capture check, like the other single-amount
                ' deductions.
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                .Item("73").Total = .Item("73").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                ' Direct Cap1 copy; an uncaptured entry simply carries its current Cap1.
                .Item("85").Total = .Item("85").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                .Item("86").Total = .Item("86").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function


    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim ua As Double
        Try
            With mCONCEPTOS

                ' Cap1 is always overwritten with the value fetched by CLS_CONCEPTO.GetSobreGiro
                ' for the trimmed worker key, current sequence and period key. Any captured Cap1
                ' is discarded, and Total then mirrors the fetched value.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits net pay plus the carried AJUSTE_anterior into a whole part, kept as net pay, and a
    ''' fraction, recorded as AJUS and added to DEDU. Cash workers adjust TOTA; all others adjust
    ''' CHEQ.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'declaracion de variables
        Dim i_redondeo As Int32

        Try
            With mCONCEPTOS
                'if para redondear el total
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate drops the fraction toward zero. TOTA 1234.67 plus
                    ' AJUSTE_anterior 0.20 gives 1234.87, so AJUS = 0.87, TOTA = 1234 and DEDU
                    ' grows by 0.87. A sum of -3.4 gives -3 and AJUS -0.4. A sum beyond the Int32
                    ' range throws and lands in the Catch.
                    i_redondeo = Decimal.Truncate(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = (.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - i_redondeo
                    .Item("TOTA").Total = i_redondeo
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                Else
                    ' Non-cash payment applies the same split to CHEQ instead of TOTA.
                    i_redondeo = Decimal.Truncate(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = (.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - i_redondeo
                    .Item("CHEQ").Total = i_redondeo
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds TOTA to whole units for cash payment only; non-cash workers are left untouched. The
    ''' difference goes to REDO and into DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_ _
            (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'declaracion de variables
        Dim d_Importe_total As Double
        Dim i_redondeo As Double


        Try
            With mCONCEPTOS
                'if para redondear el total
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round on a Double with no mode argument rounds halves to even. So
                    ' 1234.5 becomes 1234 (REDO 0.50), 1235.5 becomes 1236 (REDO -0.50), and
                    ' 1234.3 gives REDO 0.30.
                    i_redondeo = Math.Round(.Item("TOTA").Total, 0)
                    d_Importe_total = .Item("TOTA").Total - i_redondeo

                    ' Rounding the difference to 2 places removes floating-point residue from the
                    ' subtraction before it is stored and added to DEDU.
                    d_Importe_total = Math.Round(d_Importe_total, 2)

                    .Item("REDO").Total = d_Importe_total
                    .Item("TOTA").Total = i_redondeo
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Counts rows of type F for the worker in gdtFALTAS within a date window and stores the count
    ''' in both Cap1 and Total. A captured entry uses its Cap1 instead.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada _
          (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim x_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim x_Periodo As CLS_PERIODO
        Dim x_Trabajador As CLS_TRABAJADORc
        Dim x_Fecha As Date
        Dim x_Fecha_final As Date
        Dim i_Numero_dias_faltas As Integer
        Dim r() As DataRow
        Dim x_Sql As String

        Try
            x_Trabajador = mTRABAJADOR
            x_Conceptos = mCONCEPTOS
            x_Periodo = mPERIODO
            i_Numero_dias_faltas = 0

            If x_Conceptos("DIASF").Capturado = True Then
                x_Conceptos("DIASF").Total = x_Conceptos("DIASF").Cap1

            Else
                ' When PagoVigencia is anything other than NO, an uncaptured DIASF is left exactly
                ' as it was.
                If gPARAMS02.PagoVigencia = "NO" Then
                    'tomo el periodo como nuevo y no acumulo dias del pasado.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        x_Fecha = x_Periodo.FechaCorteInicial
                        x_Fecha_final = x_Periodo.FechaCorteFinal
                    Else
                        x_Fecha = x_Periodo.FechaInicial
                        x_Fecha_final = x_Periodo.FechaFinal
                    End If
                    ' If the worker's last movement date falls inside the window, counting starts
                    ' there. For example, a window from the 1st to the 15th with a last movement
                    ' on the 10th counts only the 10th to the 15th.
                    If x_Trabajador.FechaUltimoMov >= x_Fecha And x_Trabajador.FechaUltimoMov <= x_Fecha_final Then
                        x_Fecha = x_Trabajador.FechaUltimoMov
                    End If
                    ' Both bounds are inclusive and formatted dd/MM/yyyy. Each matching row counts
                    ' as one day, so two rows for the same date count as two.
                    x_Sql = "(cve146='" & x_Trabajador.Clave.Trim.Replace("'", "''") & "') and " _
                    & "(fha194>='" & Format(x_Fecha, "dd/MM/yyyy") & "' and fha194<='" & Format(x_Fecha_final, "dd/MM/yyyy") & "') and (tipo ='F')"
                    r = gdtFALTAS.Select(x_Sql)
                    i_Numero_dias_faltas = r.Length

                    ' Workers whose trimmed ClaveTipoNomina is 1 are capped at 6 days, so 8
                    ' matching rows store 6.
                    If x_Trabajador.ClaveTipoNomina.Trim = "1" And i_Numero_dias_faltas > 6 Then 'Para el caso de esquema 2, ISPT de 5 N-30
                        i_Numero_dias_faltas = 6
                    End If

                    x_Conceptos("DIASF").Cap1 = i_Numero_dias_faltas
                    x_Conceptos("DIASF").Total = i_Numero_dias_faltas 'Para que aplique el Redondeo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same window and row count as DIASF, but over gdtAUSENTISMOSc rows of type PP. It
    ''' runs regardless of PagoVigencia and has no 6-day cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad _
          (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim x_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim x_Periodo As CLS_PERIODO
        Dim x_Trabajador As CLS_TRABAJADORc
        Dim x_Fecha As Date
        Dim x_Fecha_final As Date
        Dim i_Numero_dias_faltas As Integer
        Dim r() As DataRow
        Dim x_Sql As String

        Try
            x_Trabajador = mTRABAJADOR
            x_Conceptos = mCONCEPTOS
            x_Periodo = mPERIODO
            i_Numero_dias_faltas = 0

            If x_Conceptos("DPXP").Capturado = True Then
                x_Conceptos("DPXP").Total = x_Conceptos("DPXP").Cap1

            Else
                'tomo el periodo como nuevo y no acumulo dias del pasado.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    x_Fecha = x_Periodo.FechaCorteInicial
                    x_Fecha_final = x_Periodo.FechaCorteFinal
                Else
                    x_Fecha = x_Periodo.FechaInicial
                    x_Fecha_final = x_Periodo.FechaFinal
                End If
                If x_Trabajador.FechaUltimoMov >= x_Fecha And x_Trabajador.FechaUltimoMov <= x_Fecha_final Then
                    x_Fecha = x_Trabajador.FechaUltimoMov
                End If
                x_Sql = "(cve146='" & x_Trabajador.Clave.Trim.Replace("'", "''") & "') and " _
                & "(fha194>='" & Format(x_Fecha, "dd/MM/yyyy") & "' and fha194<='" & Format(x_Fecha_final, "dd/MM/yyyy") & "') and (tipo ='PP')"
                r = gdtAUSENTISMOSc.Select(x_Sql)
                i_Numero_dias_faltas = r.Length

                x_Conceptos("DPXP").Cap1 = i_Numero_dias_faltas
                x_Conceptos("DPXP").Total = i_Numero_dias_faltas 'Para que aplique el Redondeo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG _
                (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim x_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim x_Periodo As CLS_PERIODO
        Dim x_Trabajador As CLS_TRABAJADORc
        Dim x_Fecha As Date
        Dim x_Fecha_final As Date
        Dim i_Numero_dias As Integer
        Dim r() As DataRow
        Dim x_Sql As String

        Try
            x_Trabajador = mTRABAJADOR
            x_Conceptos = mCONCEPTOS
            x_Periodo = mPERIODO
            i_Numero_dias = 0

            If x_Conceptos("DINCAP").Capturado = True Then
                x_Conceptos("DINCAP").Total = x_Conceptos("DINCAP").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    'tomo el periodo como nuevo y no acumulo dias del pasado.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        x_Fecha = x_Periodo.FechaCorteInicial
                        x_Fecha_final = x_Periodo.FechaCorteFinal
                    Else
                        x_Fecha = x_Periodo.FechaInicial
                        x_Fecha_final = x_Periodo.FechaFinal
                    End If
                    If x_Trabajador.FechaUltimoMov >= x_Fecha And x_Trabajador.FechaUltimoMov <= x_Fecha_final Then
                        x_Fecha = x_Trabajador.FechaUltimoMov
                    End If
                    x_Sql = "(CLAVE_TRABAJADOR='" & x_Trabajador.Clave.Trim.Replace("'", "''") & "') and " _
                    & "(FECHA>='" & Format(x_Fecha, "dd/MM/yyyy") & "' and FECHA<='" & Format(x_Fecha_final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    r = gdtINCAPACIDADES.Select(x_Sql)
                    i_Numero_dias = r.Length

                    If x_Trabajador.ClaveTipoNomina.Trim = "1" And i_Numero_dias > 6 Then 'Para el caso de esquema 2, ISPT de 5 N-30
                        i_Numero_dias = 6
                    End If

                    x_Conceptos("DINCAP").Cap1 = i_Numero_dias
                    x_Conceptos("DINCAP").Total = i_Numero_dias 'Para que aplique el Redondeo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Identical to DINCAP except the classification filter is M, so the two counts draw on
    ''' separate rows of the same table.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad _
                (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim x_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim x_Periodo As CLS_PERIODO
        Dim x_Trabajador As CLS_TRABAJADORc
        Dim x_Fecha As Date
        Dim x_Fecha_final As Date
        Dim i_Numero_dias As Integer
        Dim r() As DataRow
        Dim x_Sql As String

        Try
            x_Trabajador = mTRABAJADOR
            x_Conceptos = mCONCEPTOS
            x_Periodo = mPERIODO
            i_Numero_dias = 0

            If x_Conceptos("DIASM").Capturado = True Then
                x_Conceptos("DIASM").Total = x_Conceptos("DIASM").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    'tomo el periodo como nuevo y no acumulo dias del pasado.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        x_Fecha = x_Periodo.FechaCorteInicial
                        x_Fecha_final = x_Periodo.FechaCorteFinal
                    Else
                        x_Fecha = x_Periodo.FechaInicial
                        x_Fecha_final = x_Periodo.FechaFinal
                    End If
                    If x_Trabajador.FechaUltimoMov >= x_Fecha And x_Trabajador.FechaUltimoMov <= x_Fecha_final Then
                        x_Fecha = x_Trabajador.FechaUltimoMov
                    End If
                    x_Sql = "(CLAVE_TRABAJADOR='" & x_Trabajador.Clave.Trim.Replace("'", "''") & "') and " _
                    & "(FECHA>='" & Format(x_Fecha, "dd/MM/yyyy") & "' and FECHA<='" & Format(x_Fecha_final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    r = gdtINCAPACIDADES.Select(x_Sql)
                    i_Numero_dias = r.Length

                    If x_Trabajador.ClaveTipoNomina.Trim = "1" And i_Numero_dias > 6 Then 'Para el caso de esquema 2, ISPT de 5 N-30
                        i_Numero_dias = 6
                    End If

                    x_Conceptos("DIASM").Cap1 = i_Numero_dias
                    x_Conceptos("DIASM").Total = i_Numero_dias 'Para que aplique el Redondeo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region


End Class
