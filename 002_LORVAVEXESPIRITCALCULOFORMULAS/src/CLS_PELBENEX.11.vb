' Computes payroll concepts for one worker and period by writing results into entries of the
' shared concept collection, each looked up by its code string. Most deductions copy the captured
' amount Cap1 into Total, either always or only when the entry is flagged Capturado. The day-count
' methods count matching rows in global DataTables (gdtFALTAS, gdtAUSENTISMOSc, gdtINCAPACIDADES)
' inside a date window built from the period and the worker's last movement, unless a captured
' value overrides them. Some methods read other concepts' totals ("56", "TOTA", "DEDU"), so those
' must already be computed when they run. Every method traps its own exceptions and shows them in
' a message box, so a failing concept keeps its previous values and the caller keeps going.
Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the entry is not captured, Total is left exactly as it was on entry, not reset to zero.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then .Item("65A").Total = .Item("65A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is days times daily salary plus a fixed amount. Example: Cap1 = 3, SueldoDiario = 200,
    ''' Cap2 = 50 gives 3 × 200 + 50 = 650. It runs without checking Capturado, so Total is always
    ''' overwritten, and becomes 0 when both captures are 0.
    ''' </summary>
    Public Function d_65B_Retroactivo_(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2

            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 65A: Total changes only for captured entries and otherwise keeps its prior
    ''' value.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overwrites Total with Cap1 whether or not the entry is captured.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing-insurance deduction that applies only when concept "56" already has a nonzero Total,
    ''' so "56" must be computed first. A captured entry uses the first nonzero of Cap1, Cap2, Cap3.
    ''' Otherwise the premium gPARAMS02.PolizaSeguroInfonavit is charged against what mANUALES has
    ''' accumulated for "66" in the bimester. Example: premium 15 and 10 accumulated gives 5, except
    ''' at bimester start, which gives the full 15. The four nested With blocks add nothing, because
    ''' every member access inside them is fully qualified or goes through the innermost mCONCEPTOS.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                 mPERIODO As CLS_PERIODO, _
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            ' Without a nonzero "56" total the charge is forced to 0, even if an
                            ' amount was captured.
                            If .Item("56").Total <> 0 Then
                                If .Item("66").Capturado Then
                                    ' Picks the first nonzero captured field. Example: Cap1 = 0,
                                    ' Cap2 = 12, Cap3 = 20 gives 12.
                                    If .Item("66").Cap1 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap1
                                    ElseIf .Item("66").Cap2 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap2
                                    ElseIf .Item("66").Cap3 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap3
                                    Else
                                        ' This branch is reached only when Cap1 is zero, so the
                                        ' result is 0.
                                        .Item("66").Total = .Item("66").Cap1
                                    End If
                                Else
                                    ' Charges only while the bimester's accumulated amount is
                                    ' still below the premium. Once it reaches or passes the
                                    ' premium, the charge is 0.
                                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        ' At bimester end the charge is the remainder that brings
                                        ' the accumulation up to the premium. Example: premium 15,
                                        ' accumulated 9 gives 6.
                                        If mPERIODO.IsBimestreFin Then
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        ElseIf mPERIODO.IsBimestreInicio Then
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                        Else
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        End If
                                    Else
                                        .Item("66").Total = 0
                                    End If
                                End If
                            Else
                                .Item("66").Total = 0
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into Total unconditionally, so an uncaptured entry gets whatever Cap1 holds.
    ''' </summary>
    Public Function d_67A_DEUDORES_DIVERSOS(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("67A").Total = .Item("67A").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same unconditional copy of Cap1 into Total as 67A, for entry "67B".
    ''' </summary>
    Public Function d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("67B").Total = .Item("67B").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional copy of Cap1 into Total for entry "69".
    ''' </summary>
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unconditional copy of Cap1 into Total for entry "73".
    ''' </summary>
    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional copy of Cap1 into Total for entry "85".
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unconditional copy of Cap1 into Total for entry "86".
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overdraft deduction taken from CLS_CONCEPTO.GetSobreGiro, keyed by the trimmed worker key,
    ''' the period's current sequence and the period key. Any value captured in Cap1 is replaced by
    ''' the fetched amount, and Total then mirrors Cap1.
    ''' </summary>
    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)

                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net total to whole units, only for workers whose pay type is cash. It needs TOTA
    ''' and DEDU to be computed already. The fraction removed from TOTA is stored in REDO and added
    ''' into DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PARTEENTERATOTAL As Double

            With mCONCEPTOS
                ' The comparison trims and upper-cases the pay type, so " efectivo " matches. Any
                ' other pay type leaves TOTA, REDO and DEDU untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with 0 decimals uses banker's rounding by default, so exact
                    ' halves go to the even integer. Example: 1234.50 becomes 1234 and 1235.50
                    ' becomes 1236.
                    PARTEENTERATOTAL = Math.Round(.Item("TOTA").Total, 0)

                    ' REDO is original minus rounded, so it is positive when rounding went down
                    ' and negative when it went up. Example: 1234.56 rounds to 1235, giving REDO =
                    ' -0.44.
                    Dim REDO As Double = .Item("TOTA").Total - PARTEENTERATOTAL
                    ' Rounding to 2 decimals removes floating-point residue from the subtraction,
                    ' such as -0.4399999.
                    REDO = Math.Round(REDO, 2)

                    .Item("REDO").Total = REDO
                    .Item("TOTA").Total = PARTEENTERATOTAL
                    ' The signed REDO is added to DEDU. Example: REDO = -0.44 lowers DEDU by 0.44,
                    ' and TOTA 1234.40 gives REDO = 0.40, raising DEDU by 0.40.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days-of-bonus concept that only takes a captured value. If not captured, Total stays as it
    ''' was.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


    ''' <summary>
    ''' Days-of-profit-sharing concept with the same capture-only rule as DAGU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Counts unjustified-absence rows (tipo 'F') in gdtFALTAS for this worker within the period
    ''' window. A captured entry wins. With no capture, counting happens only when
    ''' gPARAMS02.PagoVigencia is "NO"; for any other value Total and Cap1 keep their previous
    ''' values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim NumReg As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Where As String
                                Dim DRS() As DataRow
                                Dim FechaInicial As Date
                                Dim FechaFinal As Date

                                ' TipoCorteAusentismo "A" selects the period's cut-off dates; any
                                ' other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                ' If the worker's last movement falls inside the window, the
                                ' window starts there instead. Example: window 1–15 with last
                                ' movement on the 10th counts only days 10–15, so earlier absences
                                ' are excluded.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Builds a DataTable.Select filter on worker key, date range
                                ' inclusive at both ends, and absence type. Dates are formatted as
                                ' dd/MM/yyyy text literals.
                                Where = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                                  "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='F')"


                                DRS = gdtFALTAS.Select(Where)
                                NumReg = DRS.Length
                                ' Mid is 1-based, so this tests the first character of Categoria.
                                ' When it is "S" the count is capped at 6. Example: 8 rows become
                                ' 6, while 5 rows stay 5.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And NumReg > 6 Then
                                    NumReg = 6
                                End If
                                ' Cap1 is set to the counted value as well as Total, so both hold
                                ' the same number after a computed run.
                                mCONCEPTOS.Item("DIASF").Cap1 = NumReg
                                mCONCEPTOS.Item("DIASF").Total = NumReg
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
    ''' Same counting scheme as DIASF, but for type 'U' rows in gdtFALTAS and with no cap of 6 for
    ''' any category. It is gated on PagoVigencia = "NO" unless captured.
    ''' </summary>
    Public Overridable Function c_DIASU_DiasPermisoSinGoceApoyo(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim NumReg As Integer = 0
                        If mCONCEPTOS.Item("DIASU").Capturado Then
                            mCONCEPTOS.Item("DIASU").Total = mCONCEPTOS.Item("DIASU").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Where As String
                                Dim DRS() As DataRow
                                Dim FechaInicial As Date
                                Dim FechaFinal As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                Where = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                                  "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='U')"

                                DRS = gdtFALTAS.Select(Where)
                                NumReg = DRS.Length
                                mCONCEPTOS.Item("DIASU").Cap1 = NumReg
                                mCONCEPTOS.Item("DIASU").Total = NumReg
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
    ''' Counts type 'Z' rows, read from gdtAUSENTISMOSc rather than gdtFALTAS. It uses the same
    ''' window rules and PagoVigencia gate as DIASF and applies no category cap.
    ''' </summary>
    Public Overridable Function c_DIASZ_DiasPermisoConGoceContingencia(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim NumReg As Integer = 0
                        If mCONCEPTOS.Item("DIASZ").Capturado Then
                            mCONCEPTOS.Item("DIASZ").Total = mCONCEPTOS.Item("DIASZ").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Where As String
                                Dim DRS() As DataRow
                                Dim FechaInicial As Date
                                Dim FechaFinal As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                Where = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                                  "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='Z')"


                                DRS = gdtAUSENTISMOSc.Select(Where)
                                NumReg = DRS.Length
                                mCONCEPTOS.Item("DIASZ").Cap1 = NumReg
                                mCONCEPTOS.Item("DIASZ").Total = NumReg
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
    ''' Counts type 'PP' rows in gdtAUSENTISMOSc. Unlike the other counters it has no PagoVigencia
    ''' check, so any uncaptured entry is always recounted, and no category cap applies.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim NumReg As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim Where As String
                            Dim DRS() As DataRow
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            Where = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                              "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                              "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                              "(tipo ='PP')"


                            DRS = gdtAUSENTISMOSc.Select(Where)
                            NumReg = DRS.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = NumReg
                            mCONCEPTOS.Item("DPXP").Total = NumReg
                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Justified-absence counter: type 'J' rows in gdtFALTAS, with the same window, PagoVigencia
    ''' gate and cap of 6 for "S" categories as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASJ_DiasFaltaJustificada(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim NumReg As Integer = 0
                        If mCONCEPTOS.Item("DIASJ").Capturado Then
                            mCONCEPTOS.Item("DIASJ").Total = mCONCEPTOS.Item("DIASJ").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Where As String
                                Dim DRS() As DataRow
                                Dim FechaInicial As Date
                                Dim FechaFinal As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                Where = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                                  "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='J')"

                                DRS = gdtFALTAS.Select(Where)
                                NumReg = DRS.Length
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And NumReg > 6 Then
                                    NumReg = 6
                                End If
                                mCONCEPTOS.Item("DIASJ").Cap1 = NumReg
                                mCONCEPTOS.Item("DIASJ").Total = NumReg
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
    ''' Counts incapacity rows in gdtINCAPACIDADES with tipo 'I' and clasificacion 'E'. The window
    ''' comes from TipoCorteIncapacidades instead of TipoCorteAusentismo, and this table uses the
    ''' column names CLAVE_TRABAJADOR and FECHA.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim NumReg As Integer = 0
                        Dim NumRegLicencias As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Where As String
                                Dim DRS() As DataRow
                                Dim FechaInicial As Date
                                Dim FechaFinal As Date


                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                Where = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                                  "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='I') and (clasificacion = 'E')"


                                DRS = gdtINCAPACIDADES.Select(Where)
                                NumReg = DRS.Length
                                ' Categoria is trimmed before its first character is taken, so a
                                ' leading space does not prevent the cap of 6 here. The other
                                ' counters test the untrimmed value.
                                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And NumReg > 6 Then
                                    NumReg = 6
                                End If

                                mCONCEPTOS.Item("DINCAP").Cap1 = NumReg

                                mCONCEPTOS.Item("DINCAP").Total = NumReg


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
    ''' Same as DINCAP but for clasificacion 'M' rows. It applies the cap of 6 to the untrimmed
    ''' Categoria, and counting is gated on PagoVigencia = "NO" unless captured.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim NumReg As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Where As String
                                Dim DRS() As DataRow
                                Dim FechaInicial As Date
                                Dim FechaFinal As Date

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                Where = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                                  "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='I') and (clasificacion = 'M')"


                                DRS = gdtINCAPACIDADES.Select(Where)
                                NumReg = DRS.Length
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And NumReg > 6 Then
                                    NumReg = 6
                                End If
                                mCONCEPTOS.Item("DIASM").Cap1 = NumReg
                                mCONCEPTOS.Item("DIASM").Total = NumReg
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
