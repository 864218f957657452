' Computes payroll concepts for one worker and period by writing into the concept collection
' passed in, with each concept looked up by its code string. Most deduction methods copy the
' captured amount Cap1 into Total, and some do so only when the concept is flagged as captured.
' The day-count methods also prefer a captured Cap1; otherwise they count matching rows in global
' absence or incapacity tables over a date window. Some methods read totals that other concepts
' must already hold: 66 reads concept 56, and the rounding step rewrites TOTA and DEDU, so it
' belongs after those are computed. Each method catches its own exception and shows it in a
' message box, so a failure leaves that concept as far as it got and the run goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math
Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total takes Cap1 only when the concept was captured; otherwise Total keeps whatever value it
    ''' already held. An error such as a missing 65A key goes to the message box instead of reaching
    ''' the caller.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
                    .Item("65A").Total = .Item("65A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ : " & " : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is the days in Cap1 priced at the worker's daily salary plus the amount in Cap2,
    ''' whether or not the concept is flagged as captured. For example, Cap1 = 3, SueldoDiario = 200
    ''' and Cap2 = 50 give 3 * 200 + 50 = 650.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 65A: an uncaptured concept leaves Total untouched.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado = True Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike 65A and 65C, Cap1 is copied without checking Capturado, so an uncaptured concept gets
    ''' whatever Cap1 holds.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing insurance is charged only when concept 56 already has a nonzero Total in this same
    ''' collection, so 56 must be computed before this runs; otherwise Total is forced to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("56").Total <> 0 Then
                            ' A captured value wins. The first nonzero of Cap1, Cap2 and Cap3 is
                            ' used, and if all three are zero, Total ends up 0 by way of Cap1.
                            If .Item("66").Capturado = True Then
                                If .Item("66").Cap1 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                Else
                                    If .Item("66").Cap2 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap2
                                    Else
                                        If .Item("66").Cap3 <> 0 Then
                                            .Item("66").Total = .Item("66").Cap3
                                        Else
                                            .Item("66").Total = .Item("66").Cap1
                                        End If
                                    End If
                                End If
                            Else
                                ' Inside this With block the bare .Item refers to the annual
                                ' collection, which is why each write to the current concept goes
                                ' through mCONCEPTOS explicitly. AcumuladoBimestral is read from
                                ' the annual 66 entry.
                                With mANUALES
                                    ' The charge tops the accumulated amount up to the policy
                                    ' amount and is 0 once the accumulation has reached it. For
                                    ' example, policy 15 and accumulated 10 give 5, while
                                    ' accumulated 15 or more gives 0.
                                    If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        ' End of bimester is tested before start, so a period
                                        ' flagged as both gets the shortfall rather than the full
                                        ' amount. The end branch and the middle-period branch
                                        ' compute the same value.
                                        If mPERIODO.IsBimestreFin = True Then
                                            mCONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral)
                                        Else
                                            ' In the first period of a bimester the full policy
                                            ' amount is charged and the accumulation is ignored,
                                            ' so with policy 15 and accumulated 10 the charge is
                                            ' 15, not 5.
                                            If mPERIODO.IsBimestreInicio = True Then
                                                mCONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit)
                                            Else
                                                mCONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral)
                                            End If
                                        End If
                                    Else
                                        mCONCEPTOS.Item("66").Total = 0
                                    End If
                                End With
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into Total with no Capturado check, the same as 65F.
    ''' </summary>
    Public Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("67A").Total = .Item("67A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same unconditional copy of Cap1 as 67A.
    ''' </summary>
    Public Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("67B").Total = .Item("67B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total unconditionally.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into Total unconditionally.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into Total unconditionally.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into Total unconditionally.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Cap1 is overwritten with the amount that CLS_CONCEPTO.GetSobreGiro
                        ' returns for the trimmed worker key, the period's current sequence and
                        ' the period key. Any value captured in Cap1 is therefore replaced on each
                        ' call.
                        .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        ' Total mirrors the fetched amount, so both fields agree after the call.
                        .Item("99").Total = .Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to workers whose payment type is cash, and it must run after TOTA and DEDU hold
    ''' their final values, because it rewrites both. Other workers keep TOTA, DEDU and REDO as they
    ''' are.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The payment type is trimmed and upper-cased before comparing, so " efectivo "
                ' also matches.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' System.Math.Round with no mode rounds halves to even, so 1234.50 becomes
                    ' 1234 and 1235.50 becomes 1236.
                    Dim mTotaConTotaConRedon As Double = Round(.Item("TOTA").Total, 0)
                    Dim mTotaConTota As Double = .Item("TOTA").Total
                    ' The difference keeps its sign. TOTA 1234.56 rounds to 1235 and gives REDO
                    ' -0.44, which lowers DEDU; TOTA 1234.40 rounds to 1234 and gives REDO 0.40,
                    ' which raises DEDU. Rounding the difference to 2 decimals removes
                    ' floating-point residue left by the subtraction.
                    Dim mRedon As Double = (mTotaConTota - mTotaConTotaConRedon)
                    mRedon = Round(mRedon, 2)

                    .Item("REDO").Total = mRedon
                    .Item("TOTA").Total = mTotaConTotaConRedon
                    ' DEDU is incremented rather than set. A repeated call finds TOTA already
                    ' whole, so REDO becomes 0 while DEDU keeps the adjustment from the first
                    ' call.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Days for this concept come only from a captured Cap1; when the concept is not captured,
    ''' Total is left as it was.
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
    ''' Same captured-only rule as DAGU.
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
    ''' Captured days win. Otherwise the count is computed only when gPARAMS02.PagoVigencia is "NO";
    ''' with any other value, Total and Cap1 keep their previous values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim i As Integer = 0
                        If .Item("DIASF").Capturado = True Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim qry As String
                                Dim faltas As DataRow()
                                Dim fi As DateTime
                                Dim ff As DateTime
                                ' With TipoCorteAusentismo "A" the window is the period's cutoff
                                ' dates; any other value uses the period's own start and end
                                ' dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fi = mPERIODO.FechaCorteInicial
                                    ff = mPERIODO.FechaCorteFinal
                                Else
                                    fi = mPERIODO.FechaInicial
                                    ff = mPERIODO.FechaFinal
                                End If
                                ' When the worker's last movement date falls inside the window,
                                ' counting starts from that date. For example, a window of 01/03
                                ' to 15/03 with a movement on 10/03 becomes 10/03 to 15/03; a date
                                ' outside the window leaves it unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                                    fi = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Selects rows for the trimmed worker key whose fha194 lies inside
                                ' the window, both ends included, and whose tipo is F. Dates are
                                ' written into the filter as dd/MM/yyyy text.
                                qry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='F')"
                                faltas = gdtFALTAS.Select(qry)
                                ' Each matching row counts as one day, so no matching rows give 0.
                                i = faltas.Length
                                ' For a period category whose first letter is "S" the count is
                                ' capped at 6, so 8 rows give 6; other categories keep the raw
                                ' count.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And i > 6 Then
                                    i = 6
                                End If
                                ' Both Cap1 and Total receive the count, which leaves them equal,
                                ' as the captured path does.
                                .Item("DIASF").Cap1 = i
                                .Item("DIASF").Total = i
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
    ''' Same captured-first rule, PagoVigencia check, window and gdtFALTAS query as DIASF, but for
    ''' tipo U and with no cap of 6 for "S" categories.
    ''' </summary>
    Public Overridable Function c_DIASU_DiasPermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim i As Integer = 0
                        If .Item("DIASU").Capturado = True Then
                            .Item("DIASU").Total = .Item("DIASU").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim qry As String
                                Dim faltas As DataRow()
                                Dim fi As DateTime
                                Dim ff As DateTime
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fi = mPERIODO.FechaCorteInicial
                                    ff = mPERIODO.FechaCorteFinal
                                Else
                                    fi = mPERIODO.FechaInicial
                                    ff = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                                    fi = mTRABAJADOR.FechaUltimoMov
                                End If
                                qry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='U')"
                                faltas = gdtFALTAS.Select(qry)
                                i = faltas.Length
                                .Item("DIASU").Cap1 = i
                                .Item("DIASU").Total = i
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASU_DiasPermisoSinGoceApoyo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same window rules as DIASF, but rows of tipo Z are counted in gdtAUSENTISMOSc rather than
    ''' gdtFALTAS, and the count is not capped.
    ''' </summary>
    Public Overridable Function c_DIASZ_DiasPermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim i As Integer = 0
                        If .Item("DIASZ").Capturado = True Then
                            .Item("DIASZ").Total = .Item("DIASZ").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim qry As String
                                Dim faltas As DataRow()
                                Dim fi As DateTime
                                Dim ff As DateTime
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fi = mPERIODO.FechaCorteInicial
                                    ff = mPERIODO.FechaCorteFinal
                                Else
                                    fi = mPERIODO.FechaInicial
                                    ff = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                                    fi = mTRABAJADOR.FechaUltimoMov
                                End If
                                qry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='Z')"
                                faltas = gdtAUSENTISMOSc.Select(qry)
                                i = faltas.Length
                                .Item("DIASZ").Cap1 = i
                                .Item("DIASZ").Total = i
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASZ_DiasPermisoConGoceContingencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other absence counts, this one has no PagoVigencia check. When the concept is not
    ''' captured, it always recounts rows of tipo PP in gdtAUSENTISMOSc, with no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim i As Integer = 0
                        If .Item("DPXP").Capturado = True Then
                            .Item("DPXP").Total = .Item("DPXP").Cap1
                        Else

                            Dim qry As String
                            Dim faltas As DataRow()
                            Dim fi As DateTime
                            Dim ff As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fi = mPERIODO.FechaCorteInicial
                                ff = mPERIODO.FechaCorteFinal
                            Else
                                fi = mPERIODO.FechaInicial
                                ff = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                                fi = mTRABAJADOR.FechaUltimoMov
                            End If
                            qry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            faltas = gdtAUSENTISMOSc.Select(qry)
                            i = faltas.Length
                            .Item("DPXP").Cap1 = i
                            .Item("DPXP").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as DIASF but for tipo J: the PagoVigencia check, the window, the gdtFALTAS query and
    ''' the cap of 6 for "S" categories all apply.
    ''' </summary>
    Public Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim i As Integer = 0
                        If .Item("DIASJ").Capturado = True Then
                            .Item("DIASJ").Total = .Item("DIASJ").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim qry As String
                                Dim faltas As DataRow()
                                Dim fi As DateTime
                                Dim ff As DateTime
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fi = mPERIODO.FechaCorteInicial
                                    ff = mPERIODO.FechaCorteFinal
                                Else
                                    fi = mPERIODO.FechaInicial
                                    ff = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                                    fi = mTRABAJADOR.FechaUltimoMov
                                End If
                                qry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='J')"
                                faltas = gdtFALTAS.Select(qry)
                                i = faltas.Length
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And i > 6 Then
                                    i = 6
                                End If
                                .Item("DIASJ").Cap1 = i
                                .Item("DIASJ").Total = i
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incapacity days follow their own cutoff switch, TipoCorteIncapacidades, rather than the
    ''' absence one. The movement-date rule still moves the start of the window.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim i As Integer = 0
                        Dim z As Integer = 0
                        If .Item("DINCAP").Capturado = True Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim qry As String
                                Dim inca As DataRow()
                                Dim fi As DateTime
                                Dim ff As DateTime
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fi = mPERIODO.FechaCorteInicial
                                    ff = mPERIODO.FechaCorteFinal
                                Else
                                    fi = mPERIODO.FechaInicial
                                    ff = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                                    fi = mTRABAJADOR.FechaUltimoMov
                                End If
                                qry = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                inca = gdtINCAPACIDADES.Select(qry)
                                i = inca.Length
                                ' Here the category is trimmed before its first letter is tested,
                                ' so a leading blank does not prevent the cap of 6.
                                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And i > 6 Then
                                    i = 6
                                End If
                                .Item("DINCAP").Cap1 = i
                                .Item("DINCAP").Total = i
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as DINCAP except that it counts clasificacion M.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim i As Integer = 0
                        If .Item("DIASM").Capturado = True Then
                            .Item("DIASM").Total = .Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim qry As String
                                Dim inca As DataRow()
                                Dim fi As DateTime
                                Dim ff As DateTime
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fi = mPERIODO.FechaCorteInicial
                                    ff = mPERIODO.FechaCorteFinal
                                Else
                                    fi = mPERIODO.FechaInicial
                                    ff = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                                    fi = mTRABAJADOR.FechaUltimoMov
                                End If
                                qry = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                inca = gdtINCAPACIDADES.Select(qry)
                                i = inca.Length
                                ' Unlike DINCAP, the category is tested without trimming before
                                ' the cap of 6 is applied.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And i > 6 Then i = 6
                                .Item("DIASM").Cap1 = i
                                .Item("DIASM").Total = i
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function


End Class
