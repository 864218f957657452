' Computes payroll deduction concepts and absence-day counts for one worker in one period. Each
' method writes its result into the Total (and sometimes Cap1) of a concept looked up by code in
' the concepts collection. A manually captured value (Capturado, Cap1 to Cap3) usually takes
' precedence; otherwise the value is derived from gPARAMS02 settings, other concept totals, or
' rows selected from global DataTables. Call order matters: 59 reads PERC, DVIG, DPEND, SEPD and
' DAUS, 60A copies 23, 66 depends on 56, and AJUS and REDO rewrite TOTA, CHEQ and DEDU, so those
' must already hold their final values. Every method catches any exception and shows it in a
' message box, leaving concepts as they stood when it failed.
Imports System.Windows.Forms

Partial Public Class CLS_IXRALIO

    Implements I_FORMULARIO


#Region "93. COMEDOR"

#End Region

#Region "94. COMEDOR EMPLEADOS"
    ''' <summary>
    ''' Builds the meal deduction for concept 59. When captured, a non-zero Cap1 is taken as the
    ''' amount; otherwise a non-zero Cap2 is treated as a count multiplied by gPARAMS02.Alimentos,
    ''' but only when DescuentoComedor is off. When not captured, the deduction comes from paid days
    ''' and needs three things: DescuentoComedor on, a positive PERC total, and a meal-usage flag
    ''' not starting with "N". Example: DVIG 7, DPEND 0, SEPD 0, DAUS 1 gives 6 days; TipoNomina 1
    ''' gives 5; with Alimentos 10 the total is 50.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim dolComedorxPeriodo As Double
                        Dim drDatosTra() As DataRow
                        Dim usoComedor As String

                        Dim salminDF As Double
                        Dim DolPromSemanal As Double

                        salminDF = gPARAMS02.SalarioMinimoDf

                        DolPromSemanal = salminDF * 2 * 1.2

                        ' The total is reset first, so every path that assigns nothing ends at
                        ' zero. This covers Cap2 with DescuentoComedor on, and the automatic case
                        ' when any condition fails.
                        .Item("59").Total = 0

                        If .Item("59").Capturado = True Then
                            If .Item("59").Cap1 <> 0 Then
                                .Item("59").Total = .Item("59").Cap1
                            ElseIf .Item("59").Cap2 <> 0 Then

                                If gPARAMS02.DescuentoComedor = False Then
                                    .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                                End If

                            Else
                                .Item("59").Total = 0
                            End If
                        Else

                            ' Starts empty, so a worker with no extra-data row is handled like one
                            ' whose usage is blank.
                            usoComedor = ""

                            ' Looks up the worker's extra data by trimmed key; only the first
                            ' matching row is read below.
                            drDatosTra = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")

                            If drDatosTra.Length > 0 Then
                                ' IIf evaluates both branches, but the DBNull check only picks the
                                ' result. A null column becomes an empty string so the Trim and
                                ' ToUpper calls below never see DBNull.
                                usoComedor = IIf(Not IsDBNull(drDatosTra(0).Item("uso_comedor")), drDatosTra(0).Item("uso_comedor"), "")
                            End If

                            ' And evaluates all three operands, so PERC is looked up even when
                            ' DescuentoComedor is off. Mid of an empty string returns an empty
                            ' string, which differs from "N", so workers with no usage value are
                            ' charged.
                            If gPARAMS02.DescuentoComedor = True And mCONCEPTOS("PERC").Total > 0 And Mid(usoComedor.Trim.ToUpper, 1, 1) <> "N" Then

                                dolComedorxPeriodo = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                dolComedorxPeriodo = dolComedorxPeriodo - mCONCEPTOS("DAUS").Total
                                ' The clamp happens before the payroll-type subtraction, so the
                                ' count can still go negative afterwards. The check at the final
                                ' assignment turns any non-positive count into a zero total.
                                dolComedorxPeriodo = IIf(dolComedorxPeriodo < 0, 0, dolComedorxPeriodo)

                                ' Type 1 removes one day and type 2 removes two; any other type
                                ' keeps the full count.
                                If mPERIODO.TipoNomina = 1 Then
                                    dolComedorxPeriodo = dolComedorxPeriodo - 1
                                End If

                                If mPERIODO.TipoNomina = 2 Then
                                    dolComedorxPeriodo = dolComedorxPeriodo - 2
                                End If

                                .Item("59").Total = IIf(dolComedorxPeriodo > 0, gPARAMS02.Alimentos * dolComedorxPeriodo, 0)

                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " + ex.Message)

        End Try
    End Function
#End Region


#Region "95. SEGURO VIDA MONTEPIO."
    ''' <summary>
    ''' Life insurance 60A is either the captured Cap1 or a straight copy of concept 23's total.
    ''' Concept 23 must therefore be calculated first, or a stale or zero value is copied.
    ''' </summary>
    Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("60A").Total = 0

                If .Item("60A").Capturado = True Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else

                    .Item("60A").Total = .Item("23").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " + ex.Message)

        End Try
    End Function
#End Region

#Region "96. ANTICIPO DE SUELDO"
    ''' <summary>
    ''' Salary advance needs no capture check: daily salary times Cap1 days plus the fixed Cap2
    ''' amount. Example: 300 × 2 + 50 = 650. With both captures at zero the total is zero.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)

        End Try
    End Function
#End Region


#Region "100. OTRAS DEDUCCIONES"
    ''' <summary>
    ''' Takes the first non-zero capture in the order Cap1, Cap2, Cap3. If all three are zero, Total
    ''' is left untouched and keeps whatever value it already held.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + ex.Message)

        End Try
    End Function
#End Region

#Region "101. DESCUENTO TINTORERIA"
    ''' <summary>
    ''' Acts only when the concept is captured: Cap1 becomes the total, or zero if Cap1 is zero.
    ''' When not captured, Total keeps its prior value.
    ''' </summary>
    Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("65A").Capturado = True Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " + ex.Message)
        End Try

    End Function
#End Region

#Region "65B. Retroactivo"

    ''' <summary>
    ''' Retroactive amount is Cap1 days at the worker's daily salary plus the Cap2 amount. Example:
    ''' 2 × 300 + 100 = 700.
    ''' </summary>
    Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65B").Total = (.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("65B").Cap2
            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " + ex.Message)
        End Try

    End Function

#End Region

#Region "65C. Descuento Llamadas"

    ''' <summary>
    ''' Call-charge deduction is exactly the captured Cap1, with no dependence on other concepts.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65C").Total = .Item("65C").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region "65E. Reposicion Tarjeta"

    ''' <summary>
    ''' Card replacement total mirrors Cap1 unconditionally, so an uncaptured zero yields zero.
    ''' </summary>
    Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65E").Total = .Item("65E").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region "105. INFONAVIT"
    ''' <summary>
    ''' Housing insurance applies only when concept 56 has a non-zero total; otherwise it is forced
    ''' to zero. When captured, the first non-zero of Cap1, Cap2, Cap3 is used, and the fallback
    ''' assigns Cap1, which is zero there. When not captured, the policy amount is charged only in a
    ''' period that starts a bimester; in other periods Total is left as it was.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("56").Total <> 0 Then

                            If .Item("66").Capturado = True Then
                                If .Item("66").Cap1 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                ElseIf .Item("66").Cap2 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If
                            Else

                                If mPERIODO.IsBimestreInicio = True Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                End If

                            End If

                        Else
                            .Item("66").Total = 0

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " + ex.Message)

        End Try
    End Function
#End Region

#Region "Consumo Empleado"

    ''' <summary>
    ''' Consumption-note deduction copies Cap1 unchanged.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " + ex.Message)

        End Try
    End Function

#End Region

#Region "73. Cuota EMME"

    ''' <summary>
    ''' Quota 73 copies Cap1 unchanged.
    ''' </summary>
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " + ex.Message)

        End Try
    End Function

#End Region


#Region "85. REPOS. TARJETA VALES"
    ''' <summary>
    ''' Voucher-card replacement copies Cap1 unchanged.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + ex.Message)

        End Try
    End Function
#End Region

#Region "86. REPOS. TARJETA NOMINA"
    ''' <summary>
    ''' Payroll-card replacement copies Cap1 unchanged.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + ex.Message)

        End Try
    End Function
#End Region

#Region "87. SOBRE GIRO"
    ''' <summary>
    ''' Overdraft ignores any captured value. Cap1 is overwritten with the amount returned by
    ''' CLS_CONCEPTO.GetSobreGiro for the worker key, current sequence and period key, and the total
    ''' mirrors it.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        .Item("99").Total = .Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " + ex.Message)

        End Try
    End Function
#End Region


#Region "Ajustes"

    ''' <summary>
    ''' Reduces net pay to a whole amount, carrying the previous adjustment forward. The concept
    ''' used is TOTA for cash ("EFECTIVO", compared case-insensitively after trimming), otherwise
    ''' CHEQ. The fractional remainder becomes AJUS and is added to DEDU. Example: TOTA 1234.56 plus
    ''' AJUSTE_anterior 0.30 is 1234.86, so TOTA becomes 1234, AJUS 0.86, and DEDU grows by 0.86.
    ''' </summary>
    Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    Dim TOTEFE As Int32
                    ' Decimal.Truncate drops the fraction toward zero, so a negative sum such as
                    ' -5.5 becomes -5 and leaves AJUS at -0.5. CInt raises an overflow beyond the
                    ' Int32 range, which the Catch reports.
                    TOTEFE = CInt(Decimal.Truncate(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = (.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - TOTEFE

                    .Item("TOTA").Total = TOTEFE
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total

                Else

                    Dim TOTCHE As Int32

                    ' Same truncation as the cash branch, applied to the check amount; TOTA is not
                    ' touched in this branch.
                    TOTCHE = CInt(Decimal.Truncate(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = (.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - TOTCHE

                    .Item("CHEQ").Total = TOTCHE
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " + ex.Message)

        End Try
    End Function

#End Region

#Region "Redondeo"
    ''' <summary>
    ''' Rounds cash net pay to the nearest whole unit and records the signed difference as REDO,
    ''' which is added to DEDU. Non-cash workers leave REDO, TOTA and DEDU unchanged.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim tot As Double
                Dim dif As Double

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Math.Round with no mode uses banker's rounding: 1234.5 goes to 1234, leaving
                    ' REDO 0.5, while 1235.5 goes to 1236, leaving -0.5. Example: 1234.56 rounds
                    ' to 1235, REDO is -0.44, and DEDU drops by 0.44.
                    tot = Math.Round(.Item("TOTA").Total, 0)
                    dif = .Item("TOTA").Total - tot
                    ' Rounding the difference to cents removes floating-point residue from the
                    ' subtraction.
                    dif = Math.Round(dif, 2)

                    .Item("REDO").Total = dif

                    .Item("TOTA").Total = tot
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)

        End Try
    End Function
#End Region
#Region "Ausentismos"

    ''' <summary>
    ''' Counts unjustified absence days. A captured Cap1 wins; otherwise counting happens only when
    ''' gPARAMS02.PagoVigencia is "NO", and in any other case the concept is left untouched. The
    ''' window is the period's cut dates when TipoCorteAusentismo is "A", else the period dates. If
    ''' the worker's last movement falls inside the window, counting starts there so earlier dates
    ''' are excluded.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS

                        Dim fechaInicial As Date
                        Dim fechaFinal As Date
                        Dim diasFalta As Integer = 0
                        Dim faltas() As DataRow
                        Dim filtro As String

                        If .Item("DIASF").Capturado = True Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fechaInicial = mPERIODO.FechaCorteInicial
                                    fechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    fechaInicial = mPERIODO.FechaInicial
                                    fechaFinal = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fechaInicial And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                                    fechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Both bounds are inclusive, and only rows of type 'F' for this
                                ' worker key are counted.
                                filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                                faltas = gdtFALTAS.Select(filtro)
                                ' Each matching row counts as one day, so two rows on the same
                                ' date count twice.
                                diasFalta = faltas.Length

                                ' Payroll type "1" is capped at 6 days; for example, 8 rows give
                                ' 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And diasFalta > 6 Then diasFalta = 6

                                ' Cap1 is also written, so the computed count is kept alongside
                                ' the total.
                                .Item("DIASF").Cap1 = diasFalta
                                .Item("DIASF").Total = diasFalta

                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Counts paternity-leave days with the same window rules as the absence count, using rows of
    ''' type 'PP' from gdtAUSENTISMOSc. Unlike the absence count, this runs regardless of
    ''' PagoVigencia and has no 6-day cap.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS

                        Dim fechaInicial As Date
                        Dim fechaFinal As Date
                        Dim diasPP As Integer = 0
                        Dim pp() As DataRow
                        Dim filtro As String

                        If .Item("DPXP").Capturado = True Then
                            .Item("DPXP").Total = .Item("DPXP").Cap1
                        Else

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fechaInicial = mPERIODO.FechaCorteInicial
                                fechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                fechaInicial = mPERIODO.FechaInicial
                                fechaFinal = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fechaInicial And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                                fechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            pp = gdtAUSENTISMOSc.Select(filtro)
                            diasPP = pp.Length

                            .Item("DPXP").Cap1 = diasPP
                            .Item("DPXP").Total = diasPP

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts general-illness incapacity days: rows of type 'I' with classification 'E' from
    ''' gdtINCAPACIDADES. The window is chosen by TipoCorteIncapacidades rather than the absence
    ''' setting. As with absences, it runs only when PagoVigencia is "NO" and is capped at 6 for
    ''' payroll type "1".
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS

                        Dim fechaInicial As Date
                        Dim fechaFinal As Date
                        Dim diasIncapacidad As Integer = 0
                        Dim faltas() As DataRow
                        Dim filtro As String

                        If .Item("DINCAP").Capturado = True Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fechaInicial = mPERIODO.FechaCorteInicial
                                    fechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    fechaInicial = mPERIODO.FechaInicial
                                    fechaFinal = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fechaInicial And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                                    fechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                faltas = gdtINCAPACIDADES.Select(filtro)
                                diasIncapacidad = faltas.Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And diasIncapacidad > 6 Then diasIncapacidad = 6

                                .Item("DINCAP").Cap1 = diasIncapacidad
                                .Item("DINCAP").Total = diasIncapacidad

                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Counts maternity incapacity days exactly like the general-illness count, except that rows
    ''' must have classification 'M'. The same PagoVigencia gate, window trimming by last movement,
    ''' and 6-day cap for payroll type "1" apply.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS

                        Dim fechaInicial As Date
                        Dim fechaFinal As Date
                        Dim diasIncapacidad As Integer = 0
                        Dim faltas() As DataRow
                        Dim filtro As String

                        If .Item("DIASM").Capturado = True Then
                            .Item("DIASM").Total = .Item("DIASM").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fechaInicial = mPERIODO.FechaCorteInicial
                                    fechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    fechaInicial = mPERIODO.FechaInicial
                                    fechaFinal = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fechaInicial And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                                    fechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                faltas = gdtINCAPACIDADES.Select(filtro)
                                diasIncapacidad = faltas.Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And diasIncapacidad > 6 Then diasIncapacidad = 6

                                .Item("DIASM").Cap1 = diasIncapacidad
                                .Item("DIASM").Total = diasIncapacidad

                            End If
                        End If

                    End With
                End With
            End With


        Catch ex As Exception

            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)

        End Try

    End Function

#End Region

End Class
