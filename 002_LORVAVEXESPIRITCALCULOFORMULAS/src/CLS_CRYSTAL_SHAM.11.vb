' Holds payroll concept formulas: each method takes a worker, a period and the concept collection,
' and writes its result into concept entries by key instead of returning it, since none assigns a
' return value and each call yields Nothing. Most deduction methods copy a manually captured
' amount to Total; the others work the amount out from the daily salary, from
' CLS_CONCEPTO.GetSobreGiro, or by counting absence and incapacity rows in the global tables
' gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES inside a date window set by gPARAMS02.
' d_AJUS_AJUSTES_ and d_REDO_REDONDEO_ read the TOTA or CHEQ and DEDU totals, so those must
' already be computed when they run, and both move a fractional part of the net into DEDU. Any
' exception is shown in a message box and swallowed, so entries written before the failure keep
' their new values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Imports Procnasa.CLS_TRABAJADOR
Imports Procnasa.CLS_PERIODO
Imports Procnasa.CLS_COLLECTION_CONCEPTOS
Imports Procnasa.CLS_CONCEPTO
Imports Procnasa.CLS_SUELDOS_QUINCENA
Imports Procnasa.MOD_PERCEPCIONESDEDUCCIONES

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

#Region "     -----------------AYUDA PROGRAMA FAMILIARES------------------------ "
    ''' <summary>
    ''' When concept 80 is flagged Capturado, its Total becomes the captured amount Cap1. When it is
    ''' not, Total is left exactly as it was, so a value from an earlier pass stays in place. The
    ''' worker and period arguments are only there to match the common formula signature.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' A missing key in the collection or any other error lands in the Catch, which shows the
        ' method name with the message and returns Nothing to the caller.
        Try
            With mCONCEPTOS
                If .Item("80").Capturado = True Then
                    .Item("80").Total = .Item("80").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "     -----------------MULTA SINDICAL------------------------ "
    ''' <summary>
    ''' Same captured-amount pass-through as d_80_AYUDA_PRO_FAMILIAR_, applied to concept key 81.
    ''' Total is untouched when nothing was captured.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("81").Capturado = True Then
                    .Item("81").Total = .Item("81").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "     -----------------GASTOS_MEDICOS_MENORES------------------------ "
    ''' <summary>
    ''' Copies Cap1 to Total for key 82 only when Capturado is True; mTRABAJADOR and mPERIODO are
    ''' not read.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("82").Capturado = True Then
                    .Item("82").Total = .Item("82").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "     -----------------GASTOS_MEDICOS_MAYORES------------------------ "
    ''' <summary>
    ''' Copies Cap1 to Total for key 83 only when Capturado is True, otherwise leaves Total
    ''' unchanged.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("83").Capturado = True Then
                    .Item("83").Total = .Item("83").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "     -----------------DUPLICADO_GAFETE------------------------ "
    ''' <summary>
    ''' Copies Cap1 to Total for key 84 only when Capturado is True.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "     -----------------LITE_SUPPORT------------------------ "
    ''' <summary>
    ''' Uses the alphanumeric key 84A. Lookups are by string, so it is a separate entry from 84 with
    ''' the same pass-through rule.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado = True Then
                    .Item("84A").Total = .Item("84A").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CONSUMO"
    ''' <summary>
    ''' Copies Cap1 to Total for key 69 only when Capturado is True.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "CuotaEMME"
    ''' <summary>
    ''' Copies Cap1 to Total for key 73 only when Capturado is True.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "     -----------------HORAS NO LALBORADAS------------------------ "
    ''' <summary>
    ''' Unlike the pass-through methods, this one always resets Total to 0 first. A concept that is
    ''' not captured therefore ends at zero rather than keeping an earlier value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The inner With makes the leading dot refer to the worker, which shadows the
                ' outer With. That is why every concept access below names mCONCEPTOS explicitly.
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0

                    If mCONCEPTOS.Item("77").Capturado = True Then
                        ' Cap1 holds a count of hours priced at SueldoDiario / 8 each. For
                        ' example, a daily salary of 400 and Cap1 = 3 gives 50 * 3 = 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            mCONCEPTOS.Item("77").Total = ((.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1)
                        End If
                        ' A nonzero Cap2 is taken as a direct amount and replaces the hour-based
                        ' figure. For example, Cap1 = 3 and Cap2 = 120 give Total = 120. If both
                        ' are zero, Total stays 0.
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
#End Region

#Region "     -----------------Reposicion de Tarjeta Vales------------------------ "
    ''' <summary>
    ''' Copies Cap1 to Total for key 85 only when Capturado is True.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "     -----------------Reposicion de Tarjeta Nomina------------------------ "
    ''' <summary>
    ''' Copies Cap1 to Total for key 86 only when Capturado is True.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "     -----------------FONDO FIJO------------------------ "
    ''' <summary>
    ''' Copies Cap1 to Total for key 87 only when Capturado is True.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("87").Capturado = True Then
                    .Item("87").Total = .Item("87").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "     -----------------DESC ANTICIPO NOMINA------------------------ "
    ''' <summary>
    ''' Copies Cap1 to Total for key 90 only when Capturado is True.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("90").Capturado = True Then
                    .Item("90").Total = .Item("90").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "     -----------------REINTEGRO ANTICIPO NOMINA------------------------ "
    ''' <summary>
    ''' Works on key 91 with the same pass-through rule; its message box text carries this method's
    ''' own name.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("91").Capturado = True Then
                    .Item("91").Total = .Item("91").Cap1
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "SOBREGIRO"
    ''' <summary>
    ''' There is no Capturado check here. Each call overwrites Cap1 with the value from
    ''' GetSobreGiro, so a manually captured amount for key 99 does not survive.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The lookup is keyed by the trimmed worker key, the period's current sequence and
                ' the period key. It is a Shared call, so no concept instance is needed.
                Dim SOBREGIRO As Double = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Cap1 = SOBREGIRO

                ' Total mirrors the freshly stored Cap1, so both always hold the same amount after
                ' this method.
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Folds the previous adjustment carried on the worker into the net pay and keeps only the
    ''' whole part as pay. The leftover fraction becomes AJUS and is added to DEDU. TOTA (cash) or
    ''' CHEQ (other) must already hold the final net before this runs.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The match ignores case and surrounding spaces. Any other TipoPago, including an
                ' empty one, takes the CHEQ branch. A Nothing TipoPago throws on Trim and ends in
                ' the Catch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate drops the fraction toward zero. For example, TOTA 1234.56
                    ' plus AJUSTE_anterior 0.30 gives 1234.86, so total = 1234. A negative sum of
                    ' -5.40 gives -5. A sum outside the Integer range overflows into the Catch.
                    Dim total As Integer = Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                    ' The adjustment is whatever the truncation removed. In the example above it
                    ' is 1234.86 - 1234 = 0.86; in the negative case it is -0.40.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - total

                    '-------------------------------------------------------------------------------------
                    .Item("TOTA").Total = total
                    ' DEDU is accumulated with +=, not set. Each call adds the adjustment again,
                    ' so one call per calculation keeps DEDU consistent with TOTA.
                    .Item("DEDU").Total += .Item("AJUS").Total
                    '------------------------------------------------------------------------------------
                Else
                    ' Same truncation as the cash branch, applied to CHEQ. For example, CHEQ
                    ' 980.25 with AJUSTE_anterior 0 leaves 980 in CHEQ and 0.25 in AJUS.
                    Dim total As Integer = Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - total

                    '-------------------------------------------------------------------------------------
                    .Item("CHEQ").Total = total
                    ' As in the cash branch, the fraction taken from CHEQ is added on top of DEDU.
                    .Item("DEDU").Total += .Item("AJUS").Total
                    '------------------------------------------------------------------------------------

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to cash payment. It rounds TOTA to a whole amount and moves the difference into
    ''' REDO and DEDU. For any other TipoPago, REDO, TOTA and DEDU are left untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round without a mode uses the .NET default of rounding to even at
                    ' midpoints. For example, 1234.50 becomes 1234 but 1235.50 becomes 1236.
                    Dim lrTOTA As Double = Math.Round(.Item("TOTA").Total)
                    Dim REDONDEO As Double
                    ' The difference is positive when rounding went down and negative when it went
                    ' up. For example, 1234.37 gives 0.37 and 1234.62 gives -0.38. Rounding it to
                    ' 2 decimals removes binary fraction noise from the subtraction.
                    REDONDEO = .Item("TOTA").Total - lrTOTA : REDONDEO = Math.Round(REDONDEO, 2)
                    .Item("REDO").Total = REDONDEO

                    '-------------------------------------------------------------------------------------
                    .Item("TOTA").Total = lrTOTA
                    ' Adding REDO to DEDU keeps the removed cents on the deduction side, and a
                    ' negative REDO lowers DEDU. Like d_AJUS_AJUSTES_, a repeated call adds again.
                    .Item("DEDU").Total += .Item("REDO").Total
                    '-------------------------------------------------------------------------------------
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#Region "     -----------------DiasFaltaInjustificada------------------------ "

    ''' <summary>
    ''' Returns the count of unjustified absence days in the period, written to both Cap1 and Total.
    ''' A captured value wins, and when gPARAMS02.PagoVigencia is not "NO" nothing is written and
    ''' any earlier value stays.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                               ByVal mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                               As Object
        Try
            Dim lrPERIODO As CLS_PERIODO = mPERIODO
            Dim lrFECHA1 As Date
            Dim lrFECHA2 As Date
            Dim lrRenglones As DataRow()
            Dim lrFiltro As String
            Dim lrCOUNT As Integer = 0

            ' Exit Function skips the count entirely, so a captured Cap1 is never replaced by the
            ' table count.
            If mCONCEPTOS.Item("DIASF").Capturado = True Then
                mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                ' With "A" the window is the period's cut dates, otherwise its regular start and
                ' end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lrFECHA1 = lrPERIODO.FechaCorteInicial
                    lrFECHA2 = lrPERIODO.FechaCorteFinal
                Else
                    lrFECHA1 = lrPERIODO.FechaInicial
                    lrFECHA2 = lrPERIODO.FechaFinal
                End If
                ' When the worker's last movement falls inside the window, counting starts at that
                ' date, which drops earlier absences. The non-short-circuit And evaluates both
                ' comparisons, which only costs a second comparison.
                If mTRABAJADOR.FechaUltimoMov >= lrFECHA1 And mTRABAJADOR.FechaUltimoMov <= lrFECHA2 Then
                    lrFECHA1 = mTRABAJADOR.FechaUltimoMov
                End If
                ' Single quotes in the worker key are doubled so the key stays inside its quoted
                ' literal in the DataTable.Select expression. Dates are written as dd/MM/yyyy
                ' literals, and only rows of tipo F are matched.
                lrFiltro = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" &
                           Format(lrFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(lrFECHA2, "dd/MM/yyyy") &
                           "') and (tipo ='F')"
                ' Each matching row counts as one day, so the result is the number of rows, not a
                ' sum of any column. No match gives 0.
                lrRenglones = gdtFALTAS.Select(lrFiltro)
                lrCOUNT = lrRenglones.Length

                '-----------dias faltas tope 6 PARA QUINCENALES 
                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lrCOUNT > 6 Then
                    ' For ClaveTipoNomina "1" the count is capped at 6, so 8 matching rows give 6.
                    ' Other payroll types keep the full count.
                    lrCOUNT = 6
                End If

                ' Cap1 receives the computed count as well as Total, so after the calculation the
                ' stored capture matches the result.
                mCONCEPTOS.Item("DIASF").Cap1 = lrCOUNT
                mCONCEPTOS.Item("DIASF").Total = lrCOUNT
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

#End Region

#Region "     -----------------DiasPermisoPaternidad------------------------ "

    ''' <summary>
    ''' Counts paternity-leave rows like c_DIASF_DiasFaltaInjustificada, with three differences.
    ''' There is no PagoVigencia check, so it always counts when not captured. It reads
    ''' gdtAUSENTISMOSc with tipo PP. It has no 6-day cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lrPERIODO As CLS_PERIODO = mPERIODO
            Dim lrFECHA1 As Date
            Dim lrFECHA2 As Date
            Dim lrRenglones As DataRow()
            Dim lrFiltro As String
            Dim lrCOUNT As Integer = 0

            '------------validamos si se ha capturado el dia pu el usuario
            If mCONCEPTOS.Item("DPXP").Capturado = True Then
                mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                Exit Function
            End If

            ' The window follows TipoCorteAusentismo, the same setting the absence count uses: cut
            ' dates for "A", otherwise regular period dates.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lrFECHA1 = lrPERIODO.FechaCorteInicial
                lrFECHA2 = lrPERIODO.FechaCorteFinal
            Else
                lrFECHA1 = lrPERIODO.FechaInicial
                lrFECHA2 = lrPERIODO.FechaFinal
            End If
            ' A last movement inside the window moves the start forward to it, so only leave on or
            ' after that date is counted.
            If mTRABAJADOR.FechaUltimoMov >= lrFECHA1 And mTRABAJADOR.FechaUltimoMov <= lrFECHA2 Then
                lrFECHA1 = mTRABAJADOR.FechaUltimoMov
            End If
            ' Same quote-doubling and dd/MM/yyyy literal format as the absence filter, but matched
            ' on tipo PP.
            lrFiltro = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(lrFECHA1, "dd/MM/yyyy") &
                       "' and fha194<='" & Format(lrFECHA2, "dd/MM/yyyy") & "') and (tipo ='PP')"
            lrRenglones = gdtAUSENTISMOSc.Select(lrFiltro)
            ' The count is the number of matching rows and goes to both Cap1 and Total without any
            ' upper limit.
            lrCOUNT = lrRenglones.Length
            mCONCEPTOS.Item("DPXP").Cap1 = lrCOUNT
            mCONCEPTOS.Item("DPXP").Total = lrCOUNT

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

#End Region

#Region "     -----------------DiasIncapacidadEG------------------------ "

    ''' <summary>
    ''' Counts incapacity rows of clasificacion E in gdtINCAPACIDADES. It is gated by PagoVigencia =
    ''' "NO" like the absence count, and its window follows TipoCorteIncapacidades rather than the
    ''' absence setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                           ByVal mPERIODO As CLS_PERIODO,
                                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lrPERIODO As CLS_PERIODO = mPERIODO
            Dim lrFECHA1 As Date
            Dim lrFECHA2 As Date
            Dim lrRenglones As DataRow()
            Dim lrFiltro As String
            Dim lrCOUNT As Integer = 0

            '----validamos si el usuario lo ha capturado manualmente'------------
            If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                ' "A" selects the cut dates, any other value the regular period dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    lrFECHA1 = lrPERIODO.FechaCorteInicial
                    lrFECHA2 = lrPERIODO.FechaCorteFinal
                Else
                    lrFECHA1 = lrPERIODO.FechaInicial
                    lrFECHA2 = lrPERIODO.FechaFinal
                End If
                ' Moves the window start to the last movement date when that date lies inside the
                ' window.
                If mTRABAJADOR.FechaUltimoMov >= lrFECHA1 And mTRABAJADOR.FechaUltimoMov <= lrFECHA2 Then
                    lrFECHA1 = mTRABAJADOR.FechaUltimoMov
                End If
                lrFiltro = "(CLAVE_TRABAJADOR='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (FECHA>='" &
                           Format(lrFECHA1, "dd/MM/yyyy") & "' and FECHA<='" & Format(lrFECHA2, "dd/MM/yyyy") &
                           "') and (tipo ='I') and (clasificacion = 'E')"
                lrRenglones = gdtINCAPACIDADES.Select(lrFiltro)
                lrCOUNT = lrRenglones.Length

                '-----------dias incap tope 6 PARA QUINCENALES 
                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lrCOUNT > 6 Then
                    ' For ClaveTipoNomina "1" the count is capped at 6; for example, 9 rows give
                    ' 6.
                    lrCOUNT = 6
                End If

                ' Writes the possibly capped count to both Cap1 and Total.
                mCONCEPTOS.Item("DINCAP").Cap1 = lrCOUNT
                mCONCEPTOS.Item("DINCAP").Total = lrCOUNT
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

#End Region

#Region "     -----------------DiasIncapacidadMaternidad------------------------ "

    ''' <summary>
    ''' Same incapacity count as c_DINCAP_DiasIncapacidadEG, restricted to clasificacion M,
    ''' including the PagoVigencia gate and the 6-day cap for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                  ByVal mPERIODO As CLS_PERIODO,
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                                  As Object
        Try
            Dim lrPERIODO As CLS_PERIODO = mPERIODO
            Dim lrFECHA1 As Date
            Dim lrFECHA2 As Date
            Dim lrRenglones As DataRow()
            Dim lrFiltro As String
            Dim lrCOUNT As Integer = 0

            '----validamos si el usuario lo ha capturado manualmente'------------
            If mCONCEPTOS.Item("DIASM").Capturado = True Then
                mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                Exit Function
            End If
            ' When PagoVigencia is anything but "NO", DIASM keeps whatever Cap1 and Total it
            ' already had.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    lrFECHA1 = lrPERIODO.FechaCorteInicial
                    lrFECHA2 = lrPERIODO.FechaCorteFinal
                Else
                    lrFECHA1 = lrPERIODO.FechaInicial
                    lrFECHA2 = lrPERIODO.FechaFinal
                End If
                ' Moves the window start to the last movement date when that date lies inside the
                ' window.
                If mTRABAJADOR.FechaUltimoMov >= lrFECHA1 And mTRABAJADOR.FechaUltimoMov <= lrFECHA2 Then
                    lrFECHA1 = mTRABAJADOR.FechaUltimoMov
                End If
                lrFiltro = "(CLAVE_TRABAJADOR='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (FECHA>='" &
                           Format(lrFECHA1, "dd/MM/yyyy") & "' and FECHA<='" & Format(lrFECHA2, "dd/MM/yyyy") &
                           "') and (tipo ='I') and (clasificacion = 'M')"
                lrRenglones = gdtINCAPACIDADES.Select(lrFiltro)
                lrCOUNT = lrRenglones.Length
                ' The cap to 6 applies only to ClaveTipoNomina "1"; other types keep the full row
                ' count.
                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lrCOUNT > 6 Then
                    lrCOUNT = 6
                End If

                mCONCEPTOS.Item("DIASM").Cap1 = lrCOUNT
                mCONCEPTOS.Item("DIASM").Total = lrCOUNT
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region

#Region "     -----------------DiasIncapacidadRT------------------------ "

    ''' <summary>
    ''' Same incapacity count again, restricted to clasificacion T and writing to DIAST, with the
    ''' captured-value shortcut, the PagoVigencia gate and the 6-day cap.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lrPERIODO As CLS_PERIODO = mPERIODO
            Dim lrFECHA1 As Date
            Dim lrFECHA2 As Date
            Dim lrRenglones As DataRow()
            Dim lrFiltro As String
            Dim lrCOUNT As Integer = 0

            '----validamos si el usuario lo ha capturado manualmente'------------
            If mCONCEPTOS.Item("DIAST").Capturado = True Then
                mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                Exit Function
            End If
            ' Nothing is written to DIAST unless PagoVigencia is "NO" and the concept was not
            ' captured.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    lrFECHA1 = lrPERIODO.FechaCorteInicial
                    lrFECHA2 = lrPERIODO.FechaCorteFinal
                Else
                    lrFECHA1 = lrPERIODO.FechaInicial
                    lrFECHA2 = lrPERIODO.FechaFinal
                End If
                ' Moves the window start to the last movement date when that date lies inside the
                ' window.
                If mTRABAJADOR.FechaUltimoMov >= lrFECHA1 And mTRABAJADOR.FechaUltimoMov <= lrFECHA2 Then
                    lrFECHA1 = mTRABAJADOR.FechaUltimoMov
                End If
                lrFiltro = "(CLAVE_TRABAJADOR='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (FECHA>='" &
                           Format(lrFECHA1, "dd/MM/yyyy") & "' and FECHA<='" & Format(lrFECHA2, "dd/MM/yyyy") &
                           "') and (tipo ='I') and (clasificacion = 'T')"
                lrRenglones = gdtINCAPACIDADES.Select(lrFiltro)
                lrCOUNT = lrRenglones.Length

                '-----------dias incap RT tope 6 PARA QUINCENALES 
                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lrCOUNT > 6 Then
                    ' For ClaveTipoNomina "1" the count is capped at 6, so 7 rows give 6.
                    lrCOUNT = 6
                End If
                ' Cap1 and Total both receive the final count.
                mCONCEPTOS.Item("DIAST").Cap1 = lrCOUNT
                mCONCEPTOS.Item("DIAST").Total = lrCOUNT
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

#End Region

End Class
