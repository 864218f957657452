' Computes payroll concept values for one worker in one period. Each method reads the worker, the
' period and the shared concept collection, then writes Cap1 and/or Total of one concept looked up
' by its code. Most deduction methods copy a manually captured amount into Total. The others
' derive the value from the daily wage, from an overdraft lookup, or from counting absence and
' incapacity rows in global DataTables, filtered by worker key and a date window that global
' parameters choose. The rounding method reads and rewrites TOTA, REDO and DEDU, and the
' musicians' union fee reads DNOM, so those concepts must already hold their values when these
' methods run. Errors are shown in a message box and swallowed, so a failing concept does not stop
' the caller.
Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO
    ''' <summary>
    ''' Union fee for concept 77. A captured amount always wins. Otherwise only workers whose type
    ''' starts with "SM" get a computed value, and the rule depends on the company key.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
          
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Capturado marks a manually entered value. When set, its Cap1 replaces any
                    ' formula result.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid(...,1,2) takes the first two characters of the trimmed worker type,
                        ' so "SMX" and "SM" both match.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Five percent of the daily wage times the DNOM total, which must
                                ' already be computed. Example: SueldoDiario 400 and DNOM 15 give
                                ' 400 × 0.05 × 15 = 300.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS("DNOM").Total
                            End If
                            ' Company "004" gets a flat amount instead of the percentage. For any
                            ' other company, or any non-"SM" worker, Total is not written and
                            ' keeps whatever value it already had.
                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If

                    End If



                End With
            End With

        Catch ex As Exception
            ' The method name is prefixed to the exception text so the message box shows which
            ' concept failed. Execution then continues with totals as they stood when the error
            ' occurred.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured-only concept. When Capturado is set, Total becomes the captured Cap1. Otherwise
    ''' nothing is written and Total keeps its prior value. The concepts through 91 below follow
    ''' this same pattern with their own code.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same captured-to-Total copy, keyed by the alphanumeric code "78A" rather than a number.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_81_MULTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_84_DUPLICADO_GAFETE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_84A_LITE_SUPPORT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 69 uses the same copy. These methods can run in any order because each touches only
    ''' its own concept.
    ''' </summary>
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Unworked hours, also stored under concept key "77", the same key the union-fee method
    ''' writes. Whichever of the two runs later determines that concept's Total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset first so that a non-captured concept ends at 0 rather than keeping a
                    ' value from earlier in the run.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is taken as a number of hours, priced at one eighth of the
                            ' daily wage. Example: SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 =
                            ' 150.
                            mCONCEPTOS.Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' A nonzero Cap2 is a direct amount and overrides the hour-based result.
                        ' Example: Cap1 3 and Cap2 200 leave Total at 200.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If


                End With


            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_87_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Overdraft deduction. It is looked up rather than captured, so any Cap1 entered by hand is
    ''' overwritten on every run.
    ''' </summary>
    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' GetSobreGiro receives the trimmed worker key, the period's current
                        ' sequence and the period key. Its result is stored in Cap1 and then
                        ' mirrored into Total.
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
    ''' Cash-payment rounding. The net TOTA is rounded to whole units, and the difference is
    ''' recorded in REDO and folded into DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' UCase makes the comparison case-insensitive. Workers with any other payment type
                ' keep their unrounded TOTA, and REDO is not written for them.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim ua, ub As Double
                    ' Math.Round with zero decimals uses .NET's default round-half-to-even. So
                    ' 1234.5 becomes 1234 while 1235.5 becomes 1236.
                    ua = System.Math.Round(mCONCEPTOS("TOTA").Total, 0)
                    ' The remainder is original minus rounded, and its sign shows the direction.
                    ' Example: TOTA 1234.56 rounds to 1235, leaving -0.44. TOTA 1234.40 rounds to
                    ' 1234, leaving 0.40.
                    ub = mCONCEPTOS("TOTA").Total - ua
                    ' Rounding to two decimals removes floating-point noise from the subtraction,
                    ' such as -0.4399999.
                    ub = System.Math.Round(ub, 2)
                    mCONCEPTOS("REDO").Total = ub
                    mCONCEPTOS("TOTA").Total = ua

                    ' Adding REDO to DEDU keeps the deduction total consistent with the new TOTA.
                    ' With the 1234.56 example, DEDU drops by 0.44.
                    mCONCEPTOS("DEDU").Total += mCONCEPTOS("REDO").Total
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Christmas-bonus days are only ever the captured value. There is no computed fallback, so an
    ''' uncaptured DAGU keeps its earlier Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If mCONCEPTOS.Item("DAGU").Capturado Then
                            mCONCEPTOS.Item("DAGU").Total = mCONCEPTOS.Item("DAGU").Cap1

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PTU days follow the same captured-only rule as DAGU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If mCONCEPTOS.Item("DPTU").Capturado Then
                            mCONCEPTOS.Item("DPTU").Total = mCONCEPTOS.Item("DPTU").Cap1

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unjustified absence days. A captured value is used as is. Otherwise, when PagoVigencia is
    ''' "NO", the days are counted from the global absence table for this worker within the period's
    ''' window.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mINCAP As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' For any PagoVigencia value other than "NO", neither Cap1 nor Total
                            ' is written, so DIASF keeps whatever it held.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mSELECT As String
                                Dim mROWS() As DataRow
                                Dim mFIni, mFFin As Date
                                ' TipoCorteAusentismo "A" selects the period's cut-off dates. Any
                                ' other value selects the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFIni = .FechaCorteInicial
                                    mFFin = .FechaCorteFinal
                                Else
                                    mFIni = .FechaInicial
                                    mFFin = .FechaFinal
                                End If
                                ' A last movement date inside the window moves the window start to
                                ' that date. Absences recorded before it are then excluded.
                                ' Example: window 1–15 with a movement on the 10th counts only the
                                ' 10th through the 15th.
                                If mTRABAJADOR.FechaUltimoMov >= mFIni And mTRABAJADOR.FechaUltimoMov <= mFFin Then
                                    mFIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Single quotes in the worker key are doubled so the key stays one
                                ' string literal in the DataTable.Select filter. Dates are written
                                ' as day/month/year text, and only rows with tipo 'F' are counted.
                                mSELECT = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                             "(fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and " & _
                                             "fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='F')"
                                ' Each matching row counts as one absence day, so two rows on the
                                ' same date count twice.
                                mROWS = MOD_TABLAS.gdtFALTAS.Select(mSELECT)
                                mINCAP = mROWS.Length
                                ' Payroll type "1" caps the count at 6. Example: 8 matching rows
                                ' yield 6. Other payroll types keep the full count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mINCAP > 6 Then
                                    mINCAP = 6
                                End If

                                ' The count is stored in Cap1 as well as Total, so later readers
                                ' of either field see the computed value.
                                mCONCEPTOS.Item("DIASF").Cap1 = mINCAP
                                mCONCEPTOS.Item("DIASF").Total = mINCAP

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
    ''' Paternity-leave days, counted from the absence table with tipo 'PP'. Unlike DIASF, the count
    ''' does not depend on PagoVigencia, and no cap applies.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO


                        Dim mINCAP As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim mSELECT As String
                            Dim mROWS() As DataRow
                            Dim mFIni, mFFin As Date
                            ' The window rules match DIASF: either cut-off or period dates, with
                            ' the start moved to a last movement date that falls inside the
                            ' window.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFIni = .FechaCorteInicial
                                mFFin = .FechaCorteFinal
                            Else
                                mFIni = .FechaInicial
                                mFFin = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFIni And mTRABAJADOR.FechaUltimoMov <= mFFin Then
                                mFIni = mTRABAJADOR.FechaUltimoMov
                            End If
                            mSELECT = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                         "(fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and " & _
                                         "fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and " & _
                                         "(tipo ='PP')"
                            ' This queries gdtAUSENTISMOSc, whose column names are those of the
                            ' faltas table, and the result is not capped.
                            mROWS = MOD_TABLAS.gdtAUSENTISMOSc.Select(mSELECT)
                            mINCAP = mROWS.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = mINCAP
                            mCONCEPTOS.Item("DPXP").Total = mINCAP

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' General-illness incapacity days, counted from the incapacity table with tipo 'I' and
    ''' clasificacion 'E'. This only happens when the value is not captured and PagoVigencia is
    ''' "NO".
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mINCAP As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mSELECT As String
                                Dim mROWS() As DataRow
                                Dim mFIni, mFFin As Date
                                ' The window here is chosen by TipoCorteIncapacidades, not by the
                                ' absence cut-off setting.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFIni = .FechaCorteInicial
                                    mFFin = .FechaCorteFinal
                                Else
                                    mFIni = .FechaInicial
                                    mFFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFIni And mTRABAJADOR.FechaUltimoMov <= mFFin Then
                                    mFIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The incapacity table uses the CLAVE_TRABAJADOR and FECHA
                                ' columns. Quotes are escaped and dates formatted the same way as
                                ' in the absence queries.
                                mSELECT = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                             "(FECHA>='" & Format(mFIni, "dd/MM/yyyy") & "' and " & _
                                             "FECHA<='" & Format(mFFin, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='I') and (clasificacion = 'E')"
                                mROWS = MOD_TABLAS.gdtINCAPACIDADES.Select(mSELECT)
                                mINCAP = mROWS.Length
                                ' A category starting with "S" caps the count at 6 days.
                                If Mid(.Categoria, 1, 1) = "S" And mINCAP > 6 Then
                                    mINCAP = 6
                                End If
                                ' A category starting with "Q" caps the count at 15 only when
                                ' CategoriaFactor is "C" and PagoConfianza is on. Example: 20 rows
                                ' for such a worker yield 15.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mINCAP > 15 Then
                                    mINCAP = 15
                                End If
                                mCONCEPTOS.Item("DINCAP").Cap1 = mINCAP
                                mCONCEPTOS.Item("DINCAP").Total = mINCAP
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
    ''' Maternity incapacity days. The flow matches DINCAP, but counts rows with clasificacion 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mINCAP As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mSELECT As String
                                Dim mROWS() As DataRow
                                Dim mFIni, mFFin As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFIni = .FechaCorteInicial
                                    mFFin = .FechaCorteFinal
                                Else
                                    mFIni = .FechaInicial
                                    mFFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFIni And mTRABAJADOR.FechaUltimoMov <= mFFin Then
                                    mFIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                mSELECT = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                             "(FECHA>='" & Format(mFIni, "dd/MM/yyyy") & "' and " & _
                                             "FECHA<='" & Format(mFFin, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='I') and (clasificacion = 'M')"
                                mROWS = MOD_TABLAS.gdtINCAPACIDADES.Select(mSELECT)
                                mINCAP = mROWS.Length
                                If Mid(.Categoria, 1, 1) = "S" And mINCAP > 6 Then
                                    mINCAP = 6
                                End If
                                ' Unlike DINCAP, the 15-day cap for "Q" categories does not check
                                ' CategoriaFactor. Only PagoConfianza and the count matter.
                                If Mid(.Categoria, 1, 1) = "Q" And gPARAMS02.PagoConfianza And mINCAP > 15 Then
                                    mINCAP = 15
                                End If
                                mCONCEPTOS.Item("DIASM").Cap1 = mINCAP
                                mCONCEPTOS.Item("DIASM").Total = mINCAP
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message uses the method name with no space before the colon, matching the DIASF
            ' and DINCAP handlers.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)

        End Try
    End Function
End Class
