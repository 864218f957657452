' Computes payroll concept values for one worker by reading and writing entries of the concept
' collection, which are keyed by code strings such as "DVIG", "TOTA" or "49". Each method reports
' its result by changing those entries, not through a return value. The day-count methods feed
' each other: "DVAC" and "DPXP" must be set before "DVIG" is derived, later methods subtract from
' "DVIG", and both the "49" split and c_PIMSP_PROVISION_IMSS_ read those day totals. The two
' net-pay methods rewrite either "TOTA" or "CHEQ", depending on the worker's TipoPago, and move
' the removed fraction into "DEDU". Every method catches its own exceptions and shows them in a
' MessageBox prefixed with its name, so a failure keeps any writes made before it and the run goes
' on.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.MINETRA.LOGIC.BI
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.MOD_TABLAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Acts only when "65I" is marked captured, and both branches leave Total equal to Cap1: Cap1 =
    ''' 250 gives 250, and Cap1 = 0 gives 0. When the entry is not captured, Total keeps whatever
    ''' value it already had.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado = True Then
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
    ''' Applies the same rule as the "65I" method to "65J": a captured entry's Total becomes its
    ''' Cap1, and an uncaptured entry is left untouched.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado = True Then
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
    ''' Uses the same captured-only copy of Cap1 into Total for "66", written without a With block.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("66").Capturado = True Then
                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                Else

                    mCONCEPTOS.Item("66").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3, in that order: Cap1 = 0, Cap2 = 150 and
    ''' Cap3 = 200 give Total = 150. Capturado is not checked here, and when all three are zero
    ''' Total is not reset, so it keeps its earlier value.
    ''' </summary>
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

    ''' <summary>
    ''' Uses the same first-non-zero rule over Cap1, Cap2 and Cap3 as d_66A_CURSO_INGLES_, applied
    ''' to "66B"; all zeros leave Total as it was.
    ''' </summary>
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

    ''' <summary>
    ''' Uses the same first-non-zero rule over the three captures for "66C", with no Capturado
    ''' check.
    ''' </summary>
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
    ''' Uses the same first-non-zero rule for "67". Negative captures count as non-zero, so Cap1 =
    ''' -80 gives Total = -80 even when Cap2 holds a positive amount.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
    ''' Uses the same first-non-zero rule for "68"; only the earliest non-zero capture is used, and
    ''' later ones are ignored.
    ''' </summary>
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

    ''' <summary>
    ''' Uses the same first-non-zero rule for "69"; when all three captures are zero, no write
    ''' happens.
    ''' </summary>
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

    ''' <summary>
    ''' Cuts the net amount down to whole units after adding the worker's AJUSTE_anterior, and books
    ''' the cut-off fraction in "AJUS" and "DEDU". It needs "TOTA" or "CHEQ" already computed, and
    ''' it rewrites the same totals that d_REDO_REDONDEO_ rewrites.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Int32 holds the whole-unit part. Convert.ToInt32 throws OverflowException for values
        ' beyond the Int32 range, and the Catch reports that.
        Dim MiTotal As Int32

        Try
            With mCONCEPTOS
                'criterios para el neto a pagar
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate cuts toward zero: 1234.56 + 0.30 = 1234.86 gives 1234, and
                    ' a negative -5.70 gives -5.
                    MiTotal = Convert.ToInt32(Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    ' "AJUS" receives the removed fraction: 1234.86 - 1234 = 0.86, or -5.70 - (-5)
                    ' = -0.70 in the negative case.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - MiTotal
                    .Item("TOTA").Total = MiTotal
                    ' Adding the same fraction to "DEDU" keeps deductions in step with the amount
                    ' taken off the net total.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' Any TipoPago other than "EFECTIVO" (compared trimmed and upper-cased)
                    ' applies the same truncation to "CHEQ" instead of "TOTA".
                    MiTotal = Convert.ToInt32(Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - MiTotal
                    .Item("CHEQ").Total = MiTotal
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net amount to the nearest whole unit and books the signed difference in "REDO"
    ''' and "DEDU". The difference can be negative when the amount rounds up.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MiEntero As Double, MiTotal As Double
        Try
            With mCONCEPTOS
                'criterios para el neto a pagar
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds midpoints to even: 1234.56 becomes 1235,
                    ' 1234.5 becomes 1234, and 1235.5 becomes 1236.
                    MiEntero = Math.Round(.Item("TOTA").Total, 0)
                    MiTotal = (.Item("TOTA").Total - MiEntero)
                    ' The difference is kept to two decimals: 1234.56 - 1235 gives -0.44, which is
                    ' what "REDO" holds.
                    MiTotal = Math.Round(MiTotal, 2)
                    .Item("REDO").Total = MiTotal
                    .Item("TOTA").Total = MiEntero
                    ' Adding "REDO" to "DEDU" offsets the change made to the net total, as in
                    ' d_AJUS_AJUSTES_.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' For non-"EFECTIVO" payment types, the same rounding is applied to "CHEQ".
                    MiEntero = Math.Round(.Item("CHEQ").Total, 0)
                    MiTotal = (.Item("CHEQ").Total - MiEntero)
                    MiTotal = Math.Round(MiTotal, 2)
                    .Item("REDO").Total = MiTotal
                    .Item("CHEQ").Total = MiEntero
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the "49" amount into an exempt part, capped at the minimum-salary figure times the
    ''' day count, and a taxed part. It adds each part into the running "EXEN" and "PGR1" totals.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim DiasTrabajados As Integer, SalarioMinimo As Double, CuotaBase As Double, MontoExento As Double, Con As Object

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Sums the four day totals, so the "DVIG", "DVAC", "DPEND" and "DPXP"
                        ' methods must run first. Assigning the sum to Integer rounds any fraction
                        ' to the nearest integer, with midpoints going to even.
                        DiasTrabajados = ((.Item("DVIG").Total + .Item("DVAC").Total) + .Item("DPEND").Total) + .Item("DPXP").Total
                        SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        CuotaBase = SalarioMinimo * DiasTrabajados
                        ' Truncation drops the cents of the cap: 100.37 × 15 = 1505.55 becomes
                        ' 1505.
                        CuotaBase = Convert.ToDouble(Decimal.Truncate(CuotaBase))
                        ' Each configured concept's Total is added onto whatever "49" already
                        ' holds; "49" is not cleared first, so running this twice counts the
                        ' amounts twice.
                        For Each Con In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total = .Item("49").Total + .Item(Con).Total
                        Next
                        ' Exempt is the smaller of the "49" total and the cap: with a total of
                        ' 2000 and a cap of 1505, exempt is 1505 and the taxed part is 495.
                        MontoExento = IIf(.Item("49").Total <= CuotaBase, .Item("49").Total, CuotaBase)
                        .Item("EX49").Total = MontoExento
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                        ' Only the part above the cap goes into "PGR1"; the exempt part was added
                        ' to "EXEN" on the line above.
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("49").Total - .Item("EX49").Total)
                        .Item("49").Exento = MontoExento
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the "DVAC" day count, either from the capture or from the worker record.
    ''' c_DVIG_DIAS_TRABAJADOR_ subtracts this value, so this method must run before it.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasVac As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A captured entry with Cap1 = 0 leaves Total unchanged rather than
                        ' setting it to zero.
                        If .Item("DVAC").Capturado Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            End If
                        Else
                            ' An uncaptured entry takes the worker's DiasVacaciones, but only when
                            ' it is positive; zero or negative values leave Total as it was.
                            DiasVac = mTRABAJADOR.DiasVacaciones
                            If DiasVac > 0 Then
                                .Item("DVAC").Total = DiasVac
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gets the "DPXP" day count from the capture or by counting rows of type 'PP' in the absence
    ''' table for this worker within a date window.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vRows() As System.Data.DataRow, vQuery As String, FechaInicia As Date, FechaFinal As Date, DiasPP As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        DiasPP = 0
                        ' When captured, Cap1 is copied even when it is zero, unlike the DVAC and
                        ' DVIG methods.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1

                        Else
                            ' Parameter "A" selects the period's cut dates as the window; any
                            ' other value selects the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicia = .FechaCorteInicial
                                FechaFinal = .FechaCorteFinal
                            Else
                                FechaInicia = .FechaInicial
                                FechaFinal = .FechaFinal
                            End If
                            ' If the worker's last movement date falls inside the window, counting
                            ' starts from that date: a window of 1–15 with a movement on the 10th
                            ' counts from 10 to 15.
                            If (mTRABAJADOR.FechaUltimoMov >= FechaInicia) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                                FechaInicia = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Single quotes in the key are doubled so that the DataTable.Select
                            ' filter literal stays well formed.
                            vQuery = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and " & _
                                     "(fha194>='" & Format(FechaInicia, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            vRows = gdtAUSENTISMOSc.Select(vQuery)
                            ' Each matching row counts as one day, so two 'PP' rows in the window
                            ' give DPXP = 2.
                            DiasPP = vRows.Length
                            ' Writing Cap1 as well as Total stores the computed count in the
                            ' capture field, while Capturado stays false.
                            mCONCEPTOS.Item("DPXP").Cap1 = DiasPP
                            mCONCEPTOS.Item("DPXP").Total = DiasPP
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the "DVIG" day count: a non-zero capture wins; otherwise the base days minus
    ''' vacation and "DPXP" days are used. It reads "DVAC" and "DPXP", so those must already be set.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasTra As Integer = 0, Trabajador As CLS_TRABAJADORc, Periodo As CLS_PERIODO
        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO

            With mCONCEPTOS

                If .Item("DVIG").Capturado Then
                    If .Item("DVIG").Cap1 <> 0 Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    End If
                Else
                    ' When "50" is captured, the base is a fixed 15 days instead of the worker's
                    ' DiasTrabajados: 15 - (3 + 2) gives 10.
                    If .Item("50").Capturado Then
                        .Item("DVIG").Total = 15 - (.Item("DVAC").Total + .Item("DPXP").Total)
                    Else
                        .Item("DVIG").Total = Trabajador.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                    End If
                End If
                ' Clamps negative results to zero: 15 - (12 + 5) = -2 becomes 0.
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the "DAUS" count from two module-computed values for the span from the hire date to
    ''' the cut end, plus 'O' rows in the cut window. When the first value is at least 1, it also
    ''' takes a share off "DVIG", so it must run after c_DVIG_DIAS_TRABAJADOR_.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Dias donde se considerara el premio de asistencia
        Dim dAfaltas As Double, dAfaltasConPrima As Double, dtrozoPrima As Double
        Dim mCons As CLS_COLLECTION_CONCEPTOS
        Try
            Dim vQuery As String, vRows() As System.Data.DataRow, Faltas As Integer = 0
            Dim Trabajador As CLS_TRABAJADORc
            Dim Periodo As CLS_PERIODO
            Trabajador = mTRABAJADOR
            mCons = mCONCEPTOS
            Periodo = mPERIODO
            With Trabajador


                dAfaltas = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, .FechaIngreso, mPERIODO.FechaCorteFinal)
                dAfaltasConPrima = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, .FechaIngreso, mPERIODO.FechaCorteFinal)

                ' Counts this worker's rows of type 'O' between the period's cut start and cut
                ' end, with quotes in the key doubled.
                vQuery = "(cve146='" & Replace(.Clave, "'", "''") & "') and " & _
                        "(fha194>='" & Format(Periodo.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Periodo.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
                vRows = gdtFALTAS.Select(vQuery)
                Faltas = vRows.Length
                ' With dAfaltas = 2, dAfaltasConPrima = 1 and Faltas = 3, the share is 0.3332;
                ' "DVIG" drops by 0.3332 and "DAUS" = 1 + 2 + 0.3332 + 3 = 6.3332.
                If dAfaltas >= 1 Then
                    dtrozoPrima = dAfaltas * 0.1666
                    mCons("DVIG").Total -= dtrozoPrima
                    mCons("DAUS").Total = dAfaltasConPrima + dAfaltas + dtrozoPrima + Faltas
                Else
                    ' Below 1, no share is taken, and "DVIG" is not touched.
                    mCons("DAUS").Total = dAfaltasConPrima + dAfaltas + Faltas
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's DiasDescanso into "DDESC" on every call, with no capture check.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A non-zero Cap1, or any captured entry, sets Total from Cap1 and subtracts Cap1
                ' from "DVIG": Cap1 = 3 with DVIG = 12 leaves DVIG at 9. This only holds if "DVIG"
                ' was already derived.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    ' Otherwise the worker's DiasIncapacidad is used, and "DVIG" is not reduced.
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Estimates employer contributions from a rate row, the worker's integrated salary and day
    ''' counts. It writes two of the parts to "PROIV" and "PROCV" and their sum to "PIMSP". It reads
    ''' "DAUS", "DINCAP" and "DVIG", so the day-count methods must run first.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pProATP As Double, pIMSS As Double, pRiesTra As Double, pIV As Double, pGuarderias As Double
            Dim RetiroAFore As Double, pCesantV As Double, pInvV As Double, pRetiro As Double, pCesantCuota As Double, pCesantVocat As Double
            Dim BaseCoti As Double, vRows() As Data.DataRow, vRow As Data.DataRow, ConRiesTraba As Double, ConCalif As Double
            Dim DiasB As Integer, VaGuarderias As Double
            Dim DIAS As Integer

            With mPERIODO

                'SE DEBE DE MULTIPLICAR:
                'DIAS A PAGAR X PROVISION X SUELDO INTEGRADO

                'Tablas de amortizaciones MEJORAS 05-JUL-2013

                Dim SALARIOMINIMO, SALMINGUARD, SMGD As Double
                ' Both thresholds are multiples of the salary parameter: with 100, the cap is 2500
                ' and the excess threshold is 300.
                SALARIOMINIMO = gPARAMS02.SalarioMinimoDf
                SMGD = SALARIOMINIMO * 25
                SALMINGUARD = SALARIOMINIMO * 3

                ' Sorting by FECHA descending and taking the first row picks the newest rate row
                ' dated no later than now. If no row matches, every rate stays 0 and all parts
                ' come out 0.
                vRows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If vRows.Length > 0 Then
                    vRow = vRows(0)
                    pProATP = vRow("cfp")
                    pIMSS = vRow("cpp")
                    pInvV = vRow("pdp")
                    pCesantVocat = vRow("crpp")
                    pIV = vRow("ivp")
                    VaGuarderias = vRow("guard")
                    ConCalif = vRow("ivst")
                    ' These three columns fall back to 0 when they hold DBNull.
                    pRetiro = IIf(Not IsDBNull(vRow("retiro")), vRow("retiro"), 0)
                    ConRiesTraba = IIf(Not IsDBNull(vRow("cvp")), vRow("cvp"), 0)
                    RetiroAFore = IIf(Not IsDBNull(vRow("APINF")), vRow("APINF"), 0)
                End If

                With mCONCEPTOS
                    ' Assigning totals to Integer rounds fractions: a "DAUS" of 6.3332 becomes 6.
                    DIAS = .Item("DAUS").Total
                    DiasB = .Item("DINCAP").Total

                    ' The first matching employer row supplies the risk rate for the worker; with
                    ' no row, that part is 0.
                    vRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
                    If vRows.Length > 0 Then
                        vRow = vRows(0)
                        pRiesTra = vRow("RIESGO_TRABAJO")
                    Else
                        pRiesTra = 0
                    End If

                    ' The first parts use the period days minus incapacity days as their base, so
                    ' 15 days with 1 incapacity day gives 14.
                    pProATP = SALARIOMINIMO * (mPERIODO.Dias - DiasB) * (pProATP / 100)

                    ' Only the salary above the excess threshold is charged: (400 - 300) × 14 ×
                    ' 1.1% = 15.4. Salaries at or below the threshold give 0.
                    If mTRABAJADOR.SueldoIntegrado > SALMINGUARD Then
                        pIMSS = (mTRABAJADOR.SueldoIntegrado - SALMINGUARD) * (mPERIODO.Dias - DiasB) * (pIMSS / 100)
                    Else
                        pIMSS = 0
                    End If

                    pInvV = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DiasB) * (pInvV / 100))
                    pCesantVocat = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DiasB) * (pCesantVocat / 100)
                    ' From this part on, the absence count is also removed: 15 - (1 + 6) = 8 days.
                    pRiesTra = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasB + DIAS)) * (pRiesTra / 100)

                    'se cambio la provision de cesantia a vejez al 5 de julio
                    If mTRABAJADOR.SueldoIntegrado >= SMGD Then
                        ' At or above the cap, the base switches from the integrated salary to the
                        ' salary parameter times ConCalif.
                        pIV = SALARIOMINIMO * ConCalif * (mPERIODO.Dias - (DiasB + DIAS)) * (pIV / 100)
                    Else
                        pIV = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasB + DIAS)) * (pIV / 100))
                    End If

                    pGuarderias = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasB + DIAS)) * (VaGuarderias / 100))

                    ' The "PROCV" part uses the same cap switch, with the rate taken from column
                    ' cvp.
                    If mTRABAJADOR.SueldoIntegrado >= SMGD Then
                        pCesantCuota = SALARIOMINIMO * ConCalif * (mPERIODO.Dias - (DiasB + DIAS)) * (ConRiesTraba / 100)

                        pCesantV = SALARIOMINIMO * ConCalif * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (RetiroAFore / 100)
                    Else
                        pCesantCuota = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasB + DIAS)) * (ConRiesTraba / 100))

                        pCesantV = (mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (RetiroAFore / 100))
                    End If


                    .Item("PROIV").Total = pIV
                    .Item("PROCV").Total = pCesantCuota
                    ' "PIMSP" sums the eight parts computed above, including the two also stored
                    ' in "PROIV" and "PROCV".
                    .Item("PIMSP").Total = pProATP + pIMSS + pInvV + pCesantVocat + pRiesTra + pIV + pGuarderias + pCesantCuota

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
