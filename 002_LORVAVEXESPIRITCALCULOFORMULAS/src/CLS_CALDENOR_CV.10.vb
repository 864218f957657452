' Computes per-concept amounts for one worker and one payroll period by writing into the Total,
' and sometimes Cap1, of entries in the concepts collection passed in, keyed by string codes such
' as "78", "DIASF" or "REDO". Most methods copy a captured Cap1 into Total when the entry's
' Capturado flag is set and otherwise leave the entry alone. A few derive the value instead: from
' the worker's daily salary, from CLS_CONCEPTO.GetSobreGiro, from rounding the TOTA total, or by
' counting matching rows in the shared tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES
' within a date window chosen through gPARAMS02. The three provision methods pass their arguments,
' including a second concepts collection, to same-named routines in MOD_FUNCIONES. Each
' Try-wrapped method shows any exception in a message box prefixed with its own name and does not
' rethrow, so whatever was already written to the collection stays and the caller goes on.
Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Copies the captured amount Cap1 into Total for entry "78" only when Capturado is set.
    ''' Nothing resets Total here, so an uncaptured entry keeps whatever Total it already had. The
    ''' worker and period arguments are not read.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-value rule applied to entry "78A". The key is a string, so "78A" is a separate
    ''' entry from "78" and each is captured and totalled on its own.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry "80" follows the same rule. A captured Cap1 of zero still overwrites Total with zero,
    ''' because only Capturado is tested.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry "81" uses the same rule. Since no sign check is made, a captured negative Cap1 passes
    ''' through to Total unchanged.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry "84A" is distinct from entry "84", which is handled by the method above.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the copy-only methods, Total for entry "77" is first reset to 0. An uncaptured entry
    ''' therefore ends at zero rather than keeping an earlier value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("77").Total = 0
                    If .Item("77").Capturado Then
                        ' With Cap1 read as hours, the amount is SueldoDiario / 8 times Cap1. For
                        ' example, SueldoDiario 400 and Cap1 4 give 400 / 8 * 4 = 200.
                        If Not .Item("77").Cap1 = 0 Then   'Cap1  Descuento Por hrs
                            .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1

                        End If
                        ' A nonzero Cap2 is taken as a direct amount and replaces the hour-based
                        ' figure, so Cap1 4 with Cap2 150 ends with Total 150. With both zero,
                        ' Total stays 0 from the reset.
                        If Not .Item("77").Cap2 = 0 Then
                            .Item("77").Total = .Item("77").Cap2
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try


    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try

    End Function
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Entry "91" follows the same copy rule as "90" but is a separate key, so the two are captured
    ''' and totalled independently.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Entry "99" is filled on every call, regardless of Capturado. Any captured Cap1 is
    ''' overwritten by the value from CLS_CONCEPTO.GetSobreGiro, and that value is then copied to
    ''' Total.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The lookup uses the worker key with surrounding spaces trimmed, together
                        ' with the period's SecuenciaActual and Clave.
                        .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        .Item("99").Total = .Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash-paid workers, rounds TOTA to whole units and books the removed fraction as entry
    ''' "REDO". It reads the TOTA and DEDU totals, so it only has meaning once those are already
    ''' filled for this worker.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The match ignores case and surrounding spaces in TipoPago, so "efectivo "
                ' qualifies. Any other payment type leaves TOTA, REDO and DEDU untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with zero digits uses the default to-even midpoint rule, so
                    ' 1234.5 becomes 1234 while 1235.5 becomes 1236.
                    Dim iTOTAL1 As Double = System.Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is original minus rounded, so it is negative when rounding
                    ' went up. TOTA 1234.56 rounds to 1235 and gives -0.44. The two-decimal
                    ' rounding on the next line strips floating-point residue left by the
                    ' subtraction.
                    Dim iREDO As Double = .Item("TOTA").Total - iTOTAL1
                    iREDO = System.Math.Round(iREDO, 2)
                    '// Obtener el redo dentro de la colección.
                    .Item("REDO").Total = iREDO
                    .Item("TOTA").Total = iTOTAL1
                    ' DEDU changes by the same signed REDO amount; in the example it falls by
                    ' 0.44. A second call finds TOTA already whole, so REDO is set to 0 and DEDU
                    ' is unchanged.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Days for entry "DAGU" come only from the captured Cap1. The outer With blocks on worker and
    ''' period are not used by the body.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then
                            .Item("DAGU").Total = .Item("DAGU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then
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
    ''' Delegates entirely to MOD_FUNCIONES with the same arguments, including mANUALES, a second
    ''' concepts collection. There is no local Try here, so any exception from the module routine
    ''' reaches the caller instead of a message box.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        MOD_FUNCIONES.c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

    End Function
    ''' <summary>
    ''' Same pass-through form as the IMSS provision above, with no local error handling.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    Public Function c_SAR_PROVISION_SAR_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    ''' <summary>
    ''' Fills entry "DIASF". A captured Cap1 wins; otherwise, only when gPARAMS02.PagoVigencia is
    ''' "NO", it counts rows in gdtFALTAS and writes the count to both Cap1 and Total. With any
    ''' other PagoVigencia, an uncaptured entry is left as it was. Being Overridable, a derived
    ''' class can replace this rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    Dim iTOTAL As Integer = 0
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim iSQL As String
                            Dim iDIAS As Data.DataRow()
                            Dim iFECHAINI As Date
                            Dim iFECHAFIN As Date
                            ' TipoCorteAusentismo "A" selects the period's cut-off dates, instead
                            ' of its regular start and end dates, as the counting window.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                iFECHAINI = mPERIODO.FechaCorteInicial
                                iFECHAFIN = mPERIODO.FechaCorteFinal
                            Else
                                iFECHAINI = mPERIODO.FechaInicial
                                iFECHAFIN = mPERIODO.FechaFinal
                            End If

                            ' If the worker's last movement date falls inside the window, counting
                            ' starts there. For example, a window of 01/03 to 15/03 with
                            ' FechaUltimoMov 10/03 counts only 10/03 to 15/03; a date outside the
                            ' window leaves it unchanged.
                            If (mTRABAJADOR.FechaUltimoMov >= iFECHAINI And mTRABAJADOR.FechaUltimoMov <= iFECHAFIN) Then
                                iFECHAINI = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' Filter expression for DataTable.Select. It matches the worker key,
                            ' with single quotes doubled so a quote in the key stays inside the
                            ' literal, dates formatted as day/month/year strings, and type 'F'.
                            ' The number of matching rows becomes the total.
                            iSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(iFECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(iFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='F')"
                            iDIAS = gdtFALTAS.Select(iSQL)
                            iTOTAL = iDIAS.Length
                            ' The count is capped at 6 only for ClaveTipoNomina "1", so 8 matching
                            ' rows give 6. Other payroll types keep the raw count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And iTOTAL > 6 Then
                                iTOTAL = 6
                            End If
                            .Item("DIASF").Cap1 = iTOTAL
                            .Item("DIASF").Total = iTOTAL
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same window logic as DIASF, but runs regardless of PagoVigencia, reads
    ''' gdtAUSENTISMOSc with type 'PP', and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim iTOTAL As Integer = 0
                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else

                        Dim iSQL As String
                        Dim iDIAS As Data.DataRow()
                        Dim iFECHAINI As Date
                        Dim iFECHAFIN As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            iFECHAINI = mPERIODO.FechaCorteInicial
                            iFECHAFIN = mPERIODO.FechaCorteFinal
                        Else
                            iFECHAINI = mPERIODO.FechaInicial
                            iFECHAFIN = mPERIODO.FechaFinal
                        End If
                        If (mTRABAJADOR.FechaUltimoMov >= iFECHAINI And mTRABAJADOR.FechaUltimoMov <= iFECHAFIN) Then
                            iFECHAINI = mTRABAJADOR.FechaUltimoMov
                        End If
                        iSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(iFECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(iFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='PP')"
                        iDIAS = gdtAUSENTISMOSc.Select(iSQL)
                        iTOTAL = iDIAS.Length
                        .Item("DPXP").Cap1 = iTOTAL
                        .Item("DPXP").Total = iTOTAL
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtINCAPACIDADES rows with type 'I' and clasificacion 'E', filtered on the
    ''' CLAVE_TRABAJADOR and FECHA columns. The window is chosen by TipoCorteIncapacidades rather
    ''' than the absence setting. As in DIASF, this only runs when PagoVigencia is "NO" and the
    ''' entry is not captured.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    Dim iTOTAL As Integer = 0
                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim iSQL As String
                            Dim iDIAS As Data.DataRow()
                            Dim iFECHAINI As Date
                            Dim iFECHAFIN As Date
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                iFECHAINI = mPERIODO.FechaCorteInicial
                                iFECHAFIN = mPERIODO.FechaCorteFinal
                            Else
                                iFECHAINI = mPERIODO.FechaInicial
                                iFECHAFIN = mPERIODO.FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= iFECHAINI And mTRABAJADOR.FechaUltimoMov <= iFECHAFIN) Then
                                iFECHAINI = mTRABAJADOR.FechaUltimoMov
                            End If
                            iSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(iFECHAINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(iFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            iDIAS = gdtINCAPACIDADES.Select(iSQL)
                            iTOTAL = iDIAS.Length

                            ' A period category starting with "S" caps the count at 6, so 9 rows
                            ' become 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And iTOTAL > 6 Then
                                iTOTAL = 6
                            End If

                            ' A category starting with "Q" caps the count at 15 only when
                            ' CategoriaFactor is "C" and PagoConfianza is True. A "Q" period
                            ' failing either test keeps the full count, for example 18.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And iTOTAL > 15 Then
                                iTOTAL = 15
                            End If


                            .Item("DINCAP").Cap1 = iTOTAL
                            .Item("DINCAP").Total = iTOTAL
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same structure as DINCAP, differing only in the clasificacion 'M' filter and the DIASM
    ''' entry. The 6 and 15 caps are written separately in each method, so they only stay aligned if
    ''' both are edited.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim iTOTAL As Integer = 0
                    If .Item("DIASM").Capturado Then
                        .Item("DIASM").Total = .Item("DIASM").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim iSQL As String
                            Dim iDIAS As Data.DataRow()
                            Dim iFECHAINI As Date
                            Dim iFECHAFIN As Date
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                iFECHAINI = mPERIODO.FechaCorteInicial
                                iFECHAFIN = mPERIODO.FechaCorteFinal
                            Else
                                iFECHAINI = mPERIODO.FechaInicial
                                iFECHAFIN = mPERIODO.FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= iFECHAINI And mTRABAJADOR.FechaUltimoMov <= iFECHAFIN) Then
                                iFECHAINI = mTRABAJADOR.FechaUltimoMov
                            End If
                            iSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(iFECHAINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(iFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            iDIAS = gdtINCAPACIDADES.Select(iSQL)
                            iTOTAL = iDIAS.Length

                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And iTOTAL > 6 Then
                                iTOTAL = 6
                            End If

                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And iTOTAL > 15 Then
                                iTOTAL = 15
                            End If

                            .Item("DIASM").Cap1 = iTOTAL
                            .Item("DIASM").Total = iTOTAL

                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function


End Class
