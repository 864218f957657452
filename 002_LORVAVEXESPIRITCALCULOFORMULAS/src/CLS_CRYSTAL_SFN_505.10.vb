' Computes pay concept values for one worker in one period. Each public function reads the worker,
' the period and a collection of concepts keyed by code, then writes the Total (and sometimes
' Cap1) of its own concept; none returns a value, so callers rely only on these side effects. Many
' functions follow one pattern: a concept flagged Capturado takes its captured Cap1 as Total. The
' others derive values from the daily salary, an external lookup, or counts of rows in global
' DataTables, filtered by worker key and by a date window chosen through gPARAMS02 settings. Call
' order matters because the union fee reads DNOM and the rounding step rewrites TOTA and DEDU,
' which must already be computed. Two functions write concept 77, so whichever runs later decides
' its Total.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO

    ''' <summary>
    ''' Writes concept 77 from the worker type and company key. Worker types whose first two
    ''' characters are "SM" in companies "001" or "002" pay 5% of the daily salary per day counted
    ''' in DNOM; for example, SueldoDiario 400 and DNOM 15 give 400 * 0.05 * 15 = 300. Company "004"
    ''' pays a flat 284. Any other worker or company leaves Total untouched.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured entry overrides the formula, and Exit Function skips the salary
                    ' checks entirely.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                        Exit Function
                    End If
                    ' Mid takes the first two characters after trimming; a shorter type yields a
                    ' shorter string that simply fails the comparison.
                    If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' DNOM must already hold its final Total when this runs; otherwise the
                            ' fee is computed from a stale or zero day count.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If .ClaveCompania.Trim = "004" Then
                            ' The flat amount ignores both salary and days worked.
                            mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, so concept 77 keeps whatever value it
            ' held before the failing step and the run continues.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 78 and most of the functions after it down to 91 only copy a captured Cap1 into
    ''' Total. When nothing was captured, Total is not reset and keeps any value it already had.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same captured-only copy as concept 78, applied to concept 78A.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' The single-line If behaves like the block form above: Total changes only when the concept
    ''' was captured.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Also writes concept 77, so it competes with the union fee function above. Unlike the plain
    ''' captured copies, it first resets Total to 0, so an uncaptured concept ends at zero. Cap1 is
    ''' treated as hours priced at one eighth of the daily salary: SueldoDiario 400 and Cap1 3 give
    ''' 400 / 8 * 3 = 150.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        ' Cap2 is checked after Cap1, so a nonzero Cap2 replaces the hourly amount
                        ' as a direct figure; with Cap1 3 and Cap2 90, Total ends at 90.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Not gated by Capturado: each call overwrites Cap1 from the lookup, so any manually captured
    ''' value for concept 99 is replaced.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside With mPERIODO, .SecuenciaActual and .Clave resolve to the period,
                        ' while the worker key is named explicitly so it is not confused with the
                        ' period key.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to workers whose pay type, trimmed and upper-cased, is "EFECTIVO". TOTA is
    ''' rounded to a whole amount and the removed fraction is recorded in REDO and added to DEDU.
    ''' For example, TOTA 1234.56 becomes 1235, REDO is -0.44 and DEDU drops by 0.44; TOTA 1234.40
    ''' becomes 1234, with REDO 0.40.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim lREDONDEO As Double
                    Dim lREDONDEO_TOT As Double
                    ' Math.Round with no mode rounds halves to the nearest even number, so 1234.5
                    ' becomes 1234 while 1235.5 becomes 1236.
                    lREDONDEO_TOT = Math.Round(.Item("TOTA").Total, 0)
                    lREDONDEO = .Item("TOTA").Total - lREDONDEO_TOT
                    ' Rounding the difference to two decimals removes floating-point residue from
                    ' the subtraction.
                    lREDONDEO = Math.Round(lREDONDEO, 2)
                    .Item("REDO").Total = lREDONDEO
                    .Item("TOTA").Total = lREDONDEO_TOT
                    ' A second call finds TOTA already whole, sets REDO to 0 and leaves DEDU
                    ' unchanged, although REDO from the first call is overwritten.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' With the collection as the innermost With target, .Item resolves against the concepts; the
    ''' outer worker and period blocks are not used.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days for the period. A captured value wins and exits. Otherwise,
    ''' only when PagoVigencia is "NO", it counts the worker's rows of type F in gdtFALTAS within a
    ''' date window, one row per day. With any other PagoVigencia setting, neither Cap1 nor Total is
    ''' written.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lValor As Integer = 0

                        Dim lFILTRO As String
                        Dim lVIGENCIAS() As DataRow
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim lTipeIni As Date
                            Dim lTipeFin As Date
                            ' TipoCorteAusentismo "A" selects the period's cutoff dates; any other
                            ' value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lTipeIni = .FechaCorteInicial
                                lTipeFin = .FechaCorteFinal
                            Else
                                lTipeIni = .FechaInicial
                                lTipeFin = .FechaFinal
                            End If

                            ' When the worker's last movement date falls inside the window,
                            ' counting starts there. For a window of 01/03 to 15/03 and a movement
                            ' on 05/03, only 05/03 to 15/03 is counted.
                            If mTRABAJADOR.FechaUltimoMov >= lTipeIni And mTRABAJADOR.FechaUltimoMov <= lTipeFin Then
                                lTipeIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Builds a DataTable.Select expression with the trimmed worker key
                            ' quoted and both window ends formatted as dd/MM/yyyy strings; the
                            ' range is inclusive at both ends.
                            lFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                               "(fha194>='" & Format(lTipeIni, "dd/MM/yyyy") & "' and " &
                               "fha194<='" & Format(lTipeFin, "dd/MM/yyyy") & "') and " &
                               "(tipo ='F')"

                            lVIGENCIAS = gdtFALTAS.Select(lFILTRO)
                            lValor = lVIGENCIAS.Length

                            ' Workers whose payroll type key is "1" are capped at six days, so
                            ' eight matching rows count as 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lValor > 6 Then
                                lValor = 6
                            End If

                            ' Cap1 is overwritten too, so the counted figure appears as if
                            ' captured while Capturado stays unchanged.
                            mCONCEPTOS.Item("DIASF").Cap1 = lValor
                            mCONCEPTOS.Item("DIASF").Total = lValor

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts paternity leave days from gdtAUSENTISMOSc rows of type 'PP'. Unlike the absence and
    ''' incapacity counts, it is not gated by PagoVigencia and applies no cap. It uses the same
    ''' absence cutoff setting and last-movement start adjustment.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lValor As Integer = 0

                        Dim lFILTRO As String
                        Dim lVIGENCIAS() As DataRow
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            Exit Function
                        Else
                            Dim lTipeIni As Date
                            Dim lTipeFin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lTipeIni = .FechaCorteInicial
                                lTipeFin = .FechaCorteFinal
                            Else
                                lTipeIni = .FechaInicial
                                lTipeFin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lTipeIni And mTRABAJADOR.FechaUltimoMov <= lTipeFin Then
                                lTipeIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            lFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                               "(fha194>='" & Format(lTipeIni, "dd/MM/yyyy") & "' and " &
                               "fha194<='" & Format(lTipeFin, "dd/MM/yyyy") & "') and " &
                               "(tipo ='PP')"

                            ' Each matching row counts as one day, so duplicate rows for the same
                            ' date are counted twice.
                            lVIGENCIAS = gdtAUSENTISMOSc.Select(lFILTRO)
                            lValor = lVIGENCIAS.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = lValor
                            mCONCEPTOS.Item("DPXP").Total = lValor

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts general-illness incapacity days: rows in gdtINCAPACIDADES of type 'I' with
    ''' classification 'E', within a window chosen by TipoCorteIncapacidades rather than the absence
    ''' setting. This table uses CLAVE_TRABAJADOR and FECHA as its key and date columns.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lValor As Integer = 0

                        Dim lFILTRO As String
                        Dim lVIGENCIAS() As DataRow
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim lTipeIni As Date
                            Dim lTipeFin As Date
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                lTipeIni = .FechaCorteInicial
                                lTipeFin = .FechaCorteFinal
                            Else
                                lTipeIni = .FechaInicial
                                lTipeFin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lTipeIni And mTRABAJADOR.FechaUltimoMov <= lTipeFin Then
                                lTipeIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            lFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                               "(FECHA>='" & Format(lTipeIni, "dd/MM/yyyy") & "' and " &
                               "FECHA<='" & Format(lTipeFin, "dd/MM/yyyy") & "') and " &
                               "(tipo ='I') and " &
                               "(clasificacion = 'E')"

                            lVIGENCIAS = gdtINCAPACIDADES.Select(lFILTRO)
                            lValor = lVIGENCIAS.Length

                            ' A category starting with "S" caps the count at 6; for example, 9
                            ' matching rows give 6.
                            If Mid(.Categoria, 1, 1) = "S" And lValor > 6 Then
                                lValor = 6
                            End If

                            ' A category starting with "Q" is capped at 15 only when
                            ' CategoriaFactor is "C" and PagoConfianza is set. Because the two
                            ' first-letter tests exclude each other, at most one cap applies.
                            If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                If lValor > 15 Then lValor = 15
                            End If

                            mCONCEPTOS.Item("DINCAP").Cap1 = lValor
                            mCONCEPTOS.Item("DINCAP").Total = lValor

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same flow and caps as the general-illness count, but it selects maternity incapacities with
    ''' classification 'M' and writes concept DIASM.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lValor As Integer = 0

                        Dim lFILTRO As String
                        Dim lVIGENCIAS() As DataRow
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim lTipeIni As Date
                            Dim lTipeFin As Date
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                lTipeIni = .FechaCorteInicial
                                lTipeFin = .FechaCorteFinal
                            Else
                                lTipeIni = .FechaInicial
                                lTipeFin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lTipeIni And mTRABAJADOR.FechaUltimoMov <= lTipeFin Then
                                lTipeIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            lFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                               "(FECHA>='" & Format(lTipeIni, "dd/MM/yyyy") & "' and " &
                               "FECHA<='" & Format(lTipeFin, "dd/MM/yyyy") & "') and " &
                               "(tipo ='I') and " &
                               "(clasificacion = 'M')"

                            ' Reads the same global incapacity table as DINCAP; only the
                            ' classification filter separates the two counts.
                            lVIGENCIAS = gdtINCAPACIDADES.Select(lFILTRO)
                            lValor = lVIGENCIAS.Length

                            If Mid(.Categoria, 1, 1) = "S" And lValor > 6 Then
                                lValor = 6
                            End If

                            If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                If lValor > 15 Then lValor = 15
                            End If

                            mCONCEPTOS.Item("DIASM").Cap1 = lValor
                            mCONCEPTOS.Item("DIASM").Total = lValor

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' As elsewhere, the error is shown and swallowed; DIASM keeps its previous Cap1 and
            ' Total if the Select fails.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
