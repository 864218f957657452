' Computes individual payroll concept amounts for one worker in one period by writing into the
' shared concept collection, keyed by concept code. Most methods copy a captured amount into the
' concept's Total. Some recompute values from worker data, a lookup, or global absence and
' disability tables filtered by the period's date window. d_REDO_REDONDEO_ reads and rewrites the
' TOTA and DEDU totals, so it depends on those being filled first. Every method catches its own
' exceptions and shows them in a message box, so one failing concept does not stop the caller from
' running the rest.
Imports LORVAVEX.ESPIRIT.CALCULO.PROCESOS
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

    '=================================================

    Public Function d_78_ESTACIONAMIENTO_(
   ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Concept 78 follows the capture rule used by most methods here: a captured concept's
            ' Total becomes its first captured value (Cap1).
            With mCONCEPTOS
                ' When the concept is not captured, Total is not touched, so whatever value it
                ' already held stays.
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1

            End With
        Catch ex As Exception
            ' The exception is reported by prefixing the method name and then swallowed, so the
            ' method returns normally and the caller goes on to later concepts.
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function


    '=================================================

    Public Function d_78A_PAGO_BOLETOS_AVION_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Same capture rule, applied to concept 78A.
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    '=================================================

    Public Function d_79_AGUINALDO_SINDICATO_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 79 takes its Total from Cap1 only when captured.
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    '=================================================

    Public Function d_80_AYUDA_PRO_FAMILIAR_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 80 takes its Total from Cap1 only when captured.
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function


    '=================================================


    Public Function d_81_MULTA_SINDICAL_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 81 takes its Total from Cap1 only when captured.
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    '=================================================

    Public Function d_82_GASTOS_MEDICOS_MENORES_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 82 takes its Total from Cap1 only when captured.
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function


    '=================================================

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 83 takes its Total from Cap1 only when captured.
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function


    '=================================================

    Public Function d_84_DUPLICADO_GAFETE_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 84 takes its Total from Cap1 only when captured.
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function


    '=================================================


    Public Function d_84A_LITE_SUPPORT_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 84A takes its Total from Cap1 only when captured.
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function


    '=================================================
    Public Function d_69_NotasConsumo_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 69 takes its Total from Cap1 only when captured.
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function


    '=================================================
    Public Function d_73_CuotaEMME_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 73 takes its Total from Cap1 only when captured.
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    '=================================================
    Public Function d_77_HrsNoLaboradas_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim lTRABAJADOR = mTRABAJADOR

                ' Unlike the plain capture methods, concept 77 is reset first. An uncaptured
                ' concept, or one captured with both fields at zero, therefore ends at 0 rather
                ' than keeping an earlier value.
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    ' Cap1 holds hours, priced at one eighth of the daily salary. For example,
                    ' SueldoDiario 400 and Cap1 3 gives (400 / 8) * 3 = 150.
                    If .Item("77").Cap1 <> 0 Then .Item("77").Total = (lTRABAJADOR.SueldoDiario / 8) * (.Item("77").Cap1) 'Horas
                    ' Cap2 holds a direct amount and is checked second, so it wins whenever it is
                    ' non-zero. With Cap1 3 and Cap2 200, the hours result of 150 is replaced by
                    ' 200.
                    If .Item("77").Cap2 <> 0 Then .Item("77").Total = (.Item("77").Cap2) 'Importe
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    '=================================================
    Public Function d_85_ReposicionTarjetaVales_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 85 takes its Total from Cap1 only when captured.
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    '=================================================
    Public Function d_86_ReposicionTarjetaNomina_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 86 takes its Total from Cap1 only when captured.
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    '=================================================


    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 87 takes its Total from Cap1 only when captured.
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function


    '=================================================

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 90 takes its Total from Cap1 only when captured.
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    '=================================================
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 91 takes its Total from Cap1 only when captured.
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    '==========================================================================================

    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lTrab = mTRABAJADOR
                Dim lPeriod = mPERIODO
                ' Concept 99 has no Capturado check. Cap1 is fetched every time from
                ' CLS_CONCEPTO.GetSobreGiro, using the trimmed worker key plus the period's
                ' current sequence and key, so any captured value is overwritten.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(lTrab.Clave.Trim, lPeriod.SecuenciaActual, lPeriod.Clave)
                ' Total mirrors the fetched value, so Cap1 and Total stay equal for this concept.
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    Public Function d_REDO_REDONDEO_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS


                ' Rounding applies only to workers paid in cash. The pay type is trimmed and
                ' upper-cased, so "efectivo " also matches. For any other pay type, TOTA, REDO and
                ' DEDU are left as they are.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim lTotal As Double
                    Dim lRedo As Double

                    ' Math.Round with zero decimals uses banker's rounding on midpoints: 1234.5
                    ' becomes 1234, while 1235.5 becomes 1236.
                    lTotal = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the original total minus the rounded one. For example,
                    ' TOTA 1234.56 rounds to 1235, which gives -0.44; TOTA 1234.30 rounds to 1234,
                    ' which gives 0.30.
                    lRedo = .Item("TOTA").Total - lTotal
                    ' The difference is rounded to cents to drop floating-point noise from the
                    ' subtraction.
                    lRedo = Math.Round(lRedo, 2)
                    .Item("REDO").Total = lRedo
                    ' TOTA is overwritten only after REDO has been computed from the unrounded
                    ' value. Swapping these two steps would always yield a difference of 0.
                    .Item("TOTA").Total = lTotal
                    ' The rounding difference is folded into the deduction total. A positive
                    ' difference such as 0.30 raises DEDU, and a negative one such as -0.44 lowers
                    ' it.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    '=================================================
    '=================================================

    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lPERIODO = mPERIODO

            With mCONCEPTOS
                'Calcula y acumula los dias reales de aguinaldo

                If .Item("DAGU").Capturado Then
                    ' Day concept DAGU is only taken from the captured Cap1. When it is not
                    ' captured, nothing is calculated and Total keeps its prior value.
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    '=================================================

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lPERIODO = mPERIODO

            With mCONCEPTOS
                'Calcula y acumula los dias reales de PTU
                If .Item("DPTU").Capturado Then
                    ' Day concept DPTU works the same way: when captured, Total becomes Cap1;
                    ' otherwise Total is untouched.
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    '=================================================

    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lSql As String

            Dim lDtRow() As DataRow
            Dim lINTEGER As Integer = 0

            With lCONCEPTOS
                'Calcula y acumula los dias de falta injustificada
                If .Item("DIASF").Capturado Then
                    ' A captured value always takes precedence over the count from the absence
                    ' table.
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    ' The count from the table runs only when PagoVigencia is exactly "NO". Under
                    ' any other setting, an uncaptured DIASF keeps its existing Cap1 and Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim lFECHA1 As Date
                        Dim lFECHA2 As Date

                        ' TipoCorteAusentismo "A" counts absences over the period's cut-off
                        ' window. Any other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            lFECHA1 = lPERIODO.FechaCorteInicial
                            lFECHA2 = lPERIODO.FechaCorteFinal
                        Else
                            lFECHA1 = lPERIODO.FechaInicial
                            lFECHA2 = lPERIODO.FechaFinal
                        End If

                        ' If the worker's last movement falls inside the window, the window starts
                        ' there instead. For example, a window from the 1st to the 15th with a
                        ' movement on the 10th counts only the 10th to the 15th.
                        If lTRABAJADOR.FechaUltimoMov >= lFECHA1 And lTRABAJADOR.FechaUltimoMov <= lFECHA2 Then lFECHA1 = lTRABAJADOR.FechaUltimoMov

                        ' Apostrophes in the worker key are doubled so the key stays a valid
                        ' literal inside the DataTable filter. Both dates are written as
                        ' day/month/year, and only rows of type F are selected.
                        lSql = "(cve146='" & Replace(lTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(lFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA2, "dd/MM/yyyy") & "') and (tipo ='F')"
                        lDtRow = gdtFALTAS.Select(lSql)

                        ' Each matching row counts as one day, so the day total equals the number
                        ' of rows found.
                        lINTEGER = lDtRow.Length()

                        ' For workers whose payroll type key is "1", the count is capped at 6. For
                        ' example, 8 rows yields 6, while 4 rows stays 4.
                        If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lINTEGER > 6 Then
                            lINTEGER = 6
                        End If

                        ' Cap1 and Total are both set, so later readers of either field see the
                        ' computed count.
                        .Item("DIASF").Cap1 = lINTEGER
                        .Item("DIASF").Total = lINTEGER
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    '=================================================

    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lSql As String

            Dim lDtRow() As DataRow
            Dim lINTEGER As Integer = 0
            With lCONCEPTOS
                'Calcula y acumula los dias de permiso por paternidad
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim lFECHA1 As Date
                    Dim lFECHA2 As Date

                    ' Paternity leave uses the absence cut-off setting, and it has no PagoVigencia
                    ' condition, so an uncaptured DPXP is always counted from the table.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA1 = lPERIODO.FechaCorteInicial
                        lFECHA2 = lPERIODO.FechaCorteFinal
                    Else
                        lFECHA1 = lPERIODO.FechaInicial
                        lFECHA2 = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lFECHA1 And lTRABAJADOR.FechaUltimoMov <= lFECHA2 Then lFECHA1 = lTRABAJADOR.FechaUltimoMov

                    ' Paternity days come from a separate absence table, gdtAUSENTISMOSc, filtered
                    ' by type PP over the same window. The window start is moved to the last
                    ' movement as above.
                    lSql = "(cve146='" & Replace(lTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(lFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA2, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    lDtRow = gdtAUSENTISMOSc.Select(lSql)

                    lINTEGER = lDtRow.Length()


                    ' No cap is applied to this count: every matching row is included.
                    .Item("DPXP").Cap1 = lINTEGER
                    .Item("DPXP").Total = lINTEGER
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    '=================================================

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lSql As String

            Dim lDtRow() As DataRow
            Dim lINTEGER As Integer = 0

            With lCONCEPTOS
                'Calcula y acumula los dias de incapacidad por enfermedad general
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    ' Disability counts, like DIASF, are computed only when PagoVigencia is "NO".
                    ' Otherwise an uncaptured DINCAP keeps its existing values.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim lFECHA1 As Date
                        Dim lFECHA2 As Date

                        ' Disability concepts choose their window from TipoCorteIncapacidades
                        ' rather than the absence cut-off setting.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            lFECHA1 = lPERIODO.FechaCorteInicial
                            lFECHA2 = lPERIODO.FechaCorteFinal
                        Else
                            lFECHA1 = lPERIODO.FechaInicial
                            lFECHA2 = lPERIODO.FechaFinal
                        End If

                        If lTRABAJADOR.FechaUltimoMov >= lFECHA1 And lTRABAJADOR.FechaUltimoMov <= lFECHA2 Then lFECHA1 = lTRABAJADOR.FechaUltimoMov

                        lSql = "(CLAVE_TRABAJADOR='" & Replace(lTRABAJADOR.Clave.Trim, "'", "''") & "') and (FECHA>='" & Format(lFECHA1, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFECHA2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                        lDtRow = gdtINCAPACIDADES.Select(lSql)

                        lINTEGER = lDtRow.Length()

                        ' Only the first character of the period category is checked. Periods
                        ' starting with "S" cap the count at 6.
                        If Mid(lPERIODO.Categoria, 1, 1) = "S" And lINTEGER > 6 Then
                            lINTEGER = 6
                        End If
                        ' Periods starting with "Q" cap the count at 15, but only for workers
                        ' whose CategoriaFactor is "C" and only when PagoConfianza is set. For
                        ' example, 18 rows yields 15 in that case; for any other worker on a "Q"
                        ' period, all 18 are kept.
                        If Mid(lPERIODO.Categoria, 1, 1) = "Q" And lTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                            If lINTEGER > 15 Then
                                lINTEGER = 15
                            End If
                        End If

                        ' The capped count is stored in both Cap1 and Total.
                        .Item("DINCAP").Cap1 = lINTEGER
                        .Item("DINCAP").Total = lINTEGER
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    '=================================================

    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lSql As String

            Dim lDtRow() As DataRow
            Dim lINTEGER As Integer = 0

            With lCONCEPTOS
                'Calcula y acumula los dias de incapacidad por maternidad
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim lFECHA1 As Date
                        Dim lFECHA2 As Date

                        ' Maternity days follow the same window, movement and cap rules as DINCAP,
                        ' but select classification M.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            lFECHA1 = lPERIODO.FechaCorteInicial
                            lFECHA2 = lPERIODO.FechaCorteFinal
                        Else
                            lFECHA1 = lPERIODO.FechaInicial
                            lFECHA2 = lPERIODO.FechaFinal
                        End If

                        If lTRABAJADOR.FechaUltimoMov >= lFECHA1 And lTRABAJADOR.FechaUltimoMov <= lFECHA2 Then lFECHA1 = lTRABAJADOR.FechaUltimoMov

                        ' The filter differs from the general-illness one only in classification
                        ' M.
                        lSql = "(CLAVE_TRABAJADOR='" & Replace(lTRABAJADOR.Clave.Trim, "'", "''") & "') and (FECHA>='" & Format(lFECHA1, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFECHA2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                        lDtRow = gdtINCAPACIDADES.Select(lSql)

                        lINTEGER = lDtRow.Length()

                        ' The same caps apply: 6 for "S" periods, and 15 for "Q" periods when the
                        ' worker's factor is "C" and PagoConfianza is set.
                        If Mid(lPERIODO.Categoria, 1, 1) = "S" And lINTEGER > 6 Then
                            lINTEGER = 6
                        End If
                        If Mid(lPERIODO.Categoria, 1, 1) = "Q" And lTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                            If lINTEGER > 15 Then
                                lINTEGER = 15
                            End If
                        End If

                        .Item("DIASM").Cap1 = lINTEGER
                        .Item("DIASM").Total = lINTEGER
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function


    '=================================================
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lSql As String

            Dim lDtRow() As DataRow
            Dim lINTEGER As Integer = 0

            With lCONCEPTOS
                'Calcula y acumula los dias de incapacidad por riesgo de trabajo
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim lFECHA1 As Date
                        Dim lFECHA2 As Date

                        ' Work-risk days use the same window rules, again driven by
                        ' TipoCorteIncapacidades.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            lFECHA1 = lPERIODO.FechaCorteInicial
                            lFECHA2 = lPERIODO.FechaCorteFinal
                        Else
                            lFECHA1 = lPERIODO.FechaInicial
                            lFECHA2 = lPERIODO.FechaFinal
                        End If

                        If lTRABAJADOR.FechaUltimoMov >= lFECHA1 And lTRABAJADOR.FechaUltimoMov <= lFECHA2 Then lFECHA1 = lTRABAJADOR.FechaUltimoMov

                        lSql = "(CLAVE_TRABAJADOR='" & Replace(lTRABAJADOR.Clave.Trim, "'", "''") & "') and (FECHA>='" & Format(lFECHA1, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFECHA2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                        lDtRow = gdtINCAPACIDADES.Select(lSql)

                        lINTEGER = lDtRow.Length()

                        If Mid(lPERIODO.Categoria, 1, 1) = "S" And lINTEGER > 6 Then
                            lINTEGER = 6
                        End If
                        ' The 15-day cap for "Q" periods again requires CategoriaFactor "C" and
                        ' PagoConfianza.
                        If Mid(lPERIODO.Categoria, 1, 1) = "Q" And lTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                            If lINTEGER > 15 Then
                                lINTEGER = 15
                            End If
                        End If

                        ' The count, after any cap, is written to both Cap1 and Total.
                        .Item("DIAST").Cap1 = lINTEGER
                        .Item("DIAST").Total = lINTEGER
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

End Class
