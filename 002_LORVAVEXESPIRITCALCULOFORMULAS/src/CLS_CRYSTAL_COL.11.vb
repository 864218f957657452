' Computes per-worker payroll concept values for one period, as part of CLS_CRYSTAL_COL. Every
' method takes a worker, a period and a concept collection, and writes its result into collection
' items fetched by string key. Results pass between methods only through those items and the
' globals gPARAMS02, gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES. Most deductions copy a
' captured amount into Total, while the day-count methods count matching rows in filtered tables.
' Rounding reads TOTA and changes TOTA and DEDU, so it must run after both are filled; any error
' is shown in a message box and the affected totals are left as they were.
Imports CASUTIL
Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

#Region "COL"
    ''' <summary>
    ''' When the concept is flagged as captured, Total takes Cap1 unchanged. When it is not
    ''' captured, Total is not touched, so whatever value it already held survives. A missing key or
    ''' any other error is caught here and shown in a message box, and is not raised to the caller.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado = True Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same captured-value copy as concept 81, keyed on "82". An uncaptured item keeps its
    ''' prior Total.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado = True Then
                    .Item("82").Total = .Item("82").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into Total for key "83" only when the item is captured; otherwise it changes
    ''' nothing.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado = True Then
                    .Item("83").Total = .Item("83").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the captured-amount pattern for key "84": Total equals Cap1 if Capturado, else it is
    ''' left alone.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The key "84A" is alphanumeric, so the collection lookup must match that exact string. The
    ''' copy rule is the same as the numeric keys.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado = True Then
                    .Item("84A").Total = .Item("84A").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 becomes Total for key "69"; no worker or period data is read.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured copy for key "73". The worker and period arguments are accepted but unused,
    ''' which keeps the signature uniform with the other formulas.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the plain copies, this can derive the amount from the worker's daily wage and a
    ''' captured quantity, or take a direct amount that overrides it.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Resetting Total first means an uncaptured item, or one whose Cap1 and Cap2
                    ' are both zero, ends at 0 instead of keeping a value from an earlier
                    ' calculation.
                    .Item("77").Total = 0
                    If .Item("77").Capturado = True Then
                        If .Item("77").Cap1 <> 0 Then
                            ' Worked example: SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                            .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                        End If
                        ' A non-zero Cap2 replaces the amount just computed from Cap1. For
                        ' example, with Cap1 3 and Cap2 200, Total ends at 200, not 150.
                        If .Item("77").Cap2 <> 0 Then
                            .Item("77").Total = .Item("77").Cap2
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured copy for key "85": Total becomes Cap1 only when Capturado is true.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule for key "86"; an uncaptured item keeps its existing Total.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies captured Cap1 to Total for key "87".
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado = True Then
                    .Item("87").Total = .Item("87").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured copy for key "90". Any failure is reported through a message box, not an exception.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado = True Then
                    .Item("90").Total = .Item("90").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured copy for key "91", following the same rule as "90".
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado = True Then
                    .Item("91").Total = .Item("91").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado. Cap1 is always replaced by the value from CLS_CONCEPTO.GetSobreGiro, so a
    ''' manually entered amount for "99" does not survive this call.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'con este fragmento se logra que se ponga el sobregiro de la ultima semana
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The leading dots bind to the innermost With, so SecuenciaActual and
                        ' Clave are read from the period. The worker key is trimmed before the
                        ' lookup.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)

                        ' Total mirrors the fetched Cap1 exactly, with no rounding or cap.
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net total to a whole unit for workers whose payment type is "EFECTIVO", and
    ''' records the removed fraction as concept REDO. This reads TOTA, so it must run after TOTA and
    ''' DEDU are computed.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The comparison trims and upper-cases the payment type, so " efectivo" also
                ' matches. For any other type, REDO, TOTA and DEDU are left untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ''calculo el redondeo nomas pa saber cuanto sera..
                    Dim dREDONDEO As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' Math.Round with no mode rounds half to even. Example: TOTA 1234.56 rounds to
                    ' 1235, giving a difference of -0.44. TOTA 1234.50 rounds to 1234, giving a
                    ' difference of 0.50.
                    Dim dREDO As Double = .Item("TOTA").Total - dREDONDEO
                    ' Rounding the difference to two places keeps Double residue, such as
                    ' -0.4399999, out of the stored amount.
                    dREDO = Math.Round(dREDO, 2)
                    .Item("REDO").Total = dREDO
                    .Item("TOTA").Total = dREDONDEO
                    ' DEDU takes the signed difference. In the 1234.56 example DEDU drops by 0.44;
                    ' in the 1234.50 example it rises by 0.50.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days for this concept come only from capture. If DAGU is not captured, its Total stays
    ''' whatever it already was.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado = True Then
                            .Item("DAGU").Total = .Item("DAGU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule for DPTU; nothing is counted from tables.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado = True Then
                            .Item("DPTU").Total = .Item("DPTU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns unjustified-absence days. A captured value wins; otherwise, when
    ''' gPARAMS02.PagoVigencia is "NO", rows of type F in gdtFALTAS are counted within a date
    ''' window. When neither applies, Cap1 and Total keep their prior values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim nDIAS As Integer = 0
                        ' On the captured path only Total is set; Cap1 already holds the entered
                        ' days.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dFI As Date
                                Dim dFF As Date
                                ' TipoCorteAusentismo "A" selects the period's cut dates. Any
                                ' other value uses the period's start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dFI = .FechaCorteInicial
                                    dFF = .FechaCorteFinal
                                Else
                                    dFI = .FechaInicial
                                    dFF = .FechaFinal
                                End If
                                ' If the worker's last movement falls inside the window, counting
                                ' starts from that date. Absences recorded before it within the
                                ' period are therefore excluded.
                                If (mTRABAJADOR.FechaUltimoMov >= dFI) And (mTRABAJADOR.FechaUltimoMov <= dFF) Then
                                    dFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim vFILTRO As String
                                ' Dates are written into the DataTable filter as day/month/year
                                ' text, bounding fha194 on both ends inclusively.
                                vFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFF, "dd/MM/yyyy") & "') and (tipo ='F')"
                                Dim drx As DataRow() = gdtFALTAS.Select(vFILTRO)
                                ' Each matching row counts as one day, so duplicate rows for the
                                ' same date are counted twice.
                                nDIAS = drx.Length
                                ' Payroll type "1" limits the count to 6. For example, 8 matching
                                ' rows become 6; other payroll types are not limited.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And nDIAS > 6 Then
                                    nDIAS = 6
                                End If

                                ' Both Cap1 and Total get the computed count, so later formulas
                                ' see the same figure either way.
                                mCONCEPTOS.Item("DIASF").Cap1 = nDIAS
                                mCONCEPTOS.Item("DIASF").Total = nDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Differs from the other counted-day methods: there is no PagoVigencia gate, the rows come
    ''' from gdtAUSENTISMOSc with type PP, and the count has no upper limit.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim nDIAS As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim dFI As Date
                            Dim dFF As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFI = .FechaCorteInicial
                                dFF = .FechaCorteFinal
                            Else
                                dFI = .FechaInicial
                                dFF = .FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= dFI) And (mTRABAJADOR.FechaUltimoMov <= dFF) Then
                                dFI = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim vFILTRO As String
                            vFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFF, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' An empty match leaves nDIAS at 0, which still overwrites any
                            ' previous Cap1 and Total.
                            Dim drx As DataRow() = gdtAUSENTISMOSc.Select(vFILTRO)
                            nDIAS = drx.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = nDIAS
                            mCONCEPTOS.Item("DPXP").Total = nDIAS
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts general-illness incapacity days from gdtINCAPACIDADES. The window is chosen by
    ''' TipoCorteIncapacidades rather than TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim nDIAS As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dFI As Date
                                Dim dFF As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    dFI = .FechaCorteInicial
                                    dFF = .FechaCorteFinal
                                Else
                                    dFI = .FechaInicial
                                    dFF = .FechaFinal
                                End If
                                If (mTRABAJADOR.FechaUltimoMov >= dFI) And (mTRABAJADOR.FechaUltimoMov <= dFF) Then
                                    dFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim vFILTRO As String
                                vFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dFI, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                Dim drx As DataRow() = gdtINCAPACIDADES.Select(vFILTRO)
                                nDIAS = drx.Length
                                'Tope por q solo dan 6 semanas de incapacidad de tiempo
                                If Mid(.Categoria, 1, 1) = "S" And nDIAS > 6 Then
                                    nDIAS = 6
                                End If
                                ' Categoria resolves against mPERIODO, the innermost With, for
                                ' this test and the "S" test above. "S" limits the count to 6. "Q"
                                ' with factor "C" and PagoConfianza enabled limits it to 15, so 20
                                ' rows become 15.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor.Trim = "C" And gPARAMS02.PagoConfianza Then
                                    If nDIAS > 15 Then
                                        nDIAS = 15
                                    End If
                                End If
                                mCONCEPTOS.Item("DINCAP").Cap1 = nDIAS
                                mCONCEPTOS.Item("DINCAP").Total = nDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts maternity incapacity days with the same window and limits as DINCAP; only the
    ''' classification filter changes to M.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim nDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dFI As Date
                                Dim dFF As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    dFI = .FechaCorteInicial
                                    dFF = .FechaCorteFinal
                                Else
                                    dFI = .FechaInicial
                                    dFF = .FechaFinal
                                End If
                                If (mTRABAJADOR.FechaUltimoMov >= dFI) And (mTRABAJADOR.FechaUltimoMov <= dFF) Then
                                    dFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim vFILTRO As String
                                ' Only the classification M separates these rows from the
                                ' general-illness and work-risk counts drawn from the same table.
                                vFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dFI, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                Dim drx As DataRow() = gdtINCAPACIDADES.Select(vFILTRO)
                                nDIAS = drx.Length
                                'Tope por q solo dan 6 semanas de incapacidad de tiempo
                                If Mid(.Categoria, 1, 1) = "S" And nDIAS > 6 Then
                                    nDIAS = 6
                                End If
                                ' The 15-day limit needs all three conditions. If PagoConfianza is
                                ' off, a "Q" category is not limited at all.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor.Trim = "C" And gPARAMS02.PagoConfianza Then
                                    If nDIAS > 15 Then
                                        nDIAS = 15
                                    End If
                                End If

                                mCONCEPTOS.Item("DIASM").Cap1 = nDIAS
                                mCONCEPTOS.Item("DIASM").Total = nDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts work-risk incapacity days, classification T, using the same window rule and limits as
    ''' the other incapacity counts.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim nDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dFI As Date
                                Dim dFF As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    dFI = .FechaCorteInicial
                                    dFF = .FechaCorteFinal
                                Else
                                    dFI = .FechaInicial
                                    dFF = .FechaFinal
                                End If
                                If (mTRABAJADOR.FechaUltimoMov >= dFI) And (mTRABAJADOR.FechaUltimoMov <= dFF) Then
                                    dFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim vFILTRO As String
                                vFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dFI, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                Dim drx As DataRow() = gdtINCAPACIDADES.Select(vFILTRO)
                                nDIAS = drx.Length
                                'Tope por q solo dan 6 semanas de incapacidad de tiempo
                                If Mid(.Categoria, 1, 1) = "S" And nDIAS > 6 Then
                                    nDIAS = 6
                                End If
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor.Trim = "C" And gPARAMS02.PagoConfianza Then
                                    If nDIAS > 15 Then
                                        nDIAS = 15
                                    End If
                                End If
                                mCONCEPTOS.Item("DIAST").Cap1 = nDIAS
                                mCONCEPTOS.Item("DIAST").Total = nDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts solidarity-leave days as rows of type O in gdtFALTAS. It uses the absence window, the
    ''' last-movement start date and the same 6-day limit for payroll type "1" as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim nDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dFI As Date
                                Dim dFF As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dFI = .FechaCorteInicial
                                    dFF = .FechaCorteFinal
                                Else
                                    dFI = .FechaInicial
                                    dFF = .FechaFinal
                                End If
                                If (mTRABAJADOR.FechaUltimoMov >= dFI) And (mTRABAJADOR.FechaUltimoMov <= dFF) Then
                                    dFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim vFILTRO As String
                                vFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFF, "dd/MM/yyyy") & "') and (tipo ='O')"
                                Dim drx As DataRow() = gdtFALTAS.Select(vFILTRO)
                                nDIAS = drx.Length

                                ' Example: payroll type "1" with 7 matching rows gives 6; payroll
                                ' type "2" with 7 rows keeps 7.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And nDIAS > 6 Then
                                    nDIAS = 6
                                End If
                                mCONCEPTOS.Item("DIASO").Cap1 = nDIAS
                                mCONCEPTOS.Item("DIASO").Total = nDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
#End Region
End Class
