' Payroll concept formulas for one worker and one period: each function reads the worker, the
' period and the concepts collection, and writes the Cap1 and Total of one concept picked by its
' code key. Most deductions pass a captured amount straight through; a few derive an amount from
' the daily wage, count absence or disability days by filtering global DataTables, or round the
' net pay and move the cents into DEDU. Each function catches its own exceptions, shows them in a
' message box and returns Nothing. DNOM must be filled before the musician fee runs, and TOTA,
' CHEQ and DEDU before the adjustment and rounding steps run.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_VTA
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    '''''''''''''''' CALCULO DE TRABAJADORES MUSICOS  '''''''''''''''''

    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                 ) As Object
        Try

            With mCONCEPTOS
                ' Inside this nested With the leading dot refers to the worker, so every concept
                ' access below names mCONCEPTOS explicitly.
                With mTRABAJADOR
                    ' A captured amount takes priority over any computed fee, whatever the worker
                    ' type or company.
                    If mCONCEPTOS.Item("77").Capturado = True Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Only worker types whose trimmed code starts with the two characters SM
                        ' get a computed fee; for every other type the Total is left as it was
                        ' before the call.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Companies 001 and 002 pay five percent of the daily wage for
                                ' each day in DNOM, so DNOM must already be computed. For example,
                                ' a daily wage of 500 with DNOM 15 gives 500 * 0.05 * 15 = 375.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            ' Company 004 gets a flat fee regardless of wage or days; SM workers
                            ' of any other company keep their previous Total.
                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' Any failure, such as a missing concept key, is only reported on screen; the caller
            ' gets Nothing and no Total is changed after the point of failure.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    '''''''''''''''''''''''' CUOTAS '''''''''''''''''''''''''''

    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          ) As Object
        Try

            With mCONCEPTOS
                ' Parking is only set when captured; otherwise the Total keeps whatever value it
                ' already had, because nothing resets it to zero here.
                If .Item("78").Capturado = True Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              ) As Object
        Try

            With mCONCEPTOS
                ' Same pass-through rule as the other captured deductions: Cap1 becomes the Total
                ' only when the concept was captured.
                If .Item("78A").Capturado = True Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              ) As Object
        Try

            With mCONCEPTOS
                ' Captured amount is copied to the Total; without a capture the concept is
                ' untouched.
                If .Item("79").Capturado = True Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             ) As Object
        Try

            With mCONCEPTOS
                ' Pass-through of the captured amount; no wage or period data is consulted.
                If .Item("80").Capturado = True Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         ) As Object
        Try

            With mCONCEPTOS
                ' The captured fine is used as is, with no cap or sign check.
                If .Item("81").Capturado = True Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  ) As Object
        Try

            With mCONCEPTOS
                ' Minor medical expenses follow the same captured-only rule.
                If .Item("82").Capturado = True Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  ) As Object
        Try

            With mCONCEPTOS
                ' Major medical expenses follow the same captured-only rule as concept 82.
                If .Item("83").Capturado = True Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           ) As Object
        Try

            With mCONCEPTOS
                ' The captured badge replacement charge becomes the Total; nothing is computed
                ' when it is not captured.
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object
        Try

            With mCONCEPTOS
                ' Pass-through of the captured amount for concept 84A.
                If .Item("84A").Capturado = True Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       ) As Object
        Try

            With mCONCEPTOS

                ' Consumption notes come only from capture; an uncaptured concept keeps its prior
                ' Total.
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    ) As Object
        Try

            With mCONCEPTOS
                ' The captured fee is copied directly to the Total.
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''''''''''''''''''' HORAS NO LABORADAS''''''''''''
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         ) As Object
        Try

            ' This function also writes concept 77, the same key used by the musician union fee,
            ' so whichever of the two runs later decides the final Total.
            With mCONCEPTOS

                With mTRABAJADOR
                    ' Resetting to zero first means an uncaptured concept, or one captured with
                    ' both fields zero, ends at zero instead of keeping an earlier value.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado = True Then
                        ' Cap1 is read as a number of hours priced at one eighth of the daily
                        ' wage. For example, a daily wage of 400 and Cap1 of 3 give (400 / 8) * 3
                        ' = 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' A nonzero Cap2 is a direct amount and, being assigned after the hours
                        ' calculation, replaces it; with Cap1 3 and Cap2 90 the Total is 90.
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

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                 ) As Object
        Try

            With mCONCEPTOS
                ' Card replacement charges exist only when captured.
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  ) As Object
        Try

            With mCONCEPTOS
                ' Same captured-only rule as the vouchers card replacement.
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     ) As Object
        Try

            With mCONCEPTOS
                ' The captured fixed fund amount is used without change.
                If .Item("87").Capturado = True Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             ) As Object
        Try

            With mCONCEPTOS

                ' Payroll advance discount is taken from capture only.
                If .Item("90").Capturado = True Then
                    .Item("90").Total = .Item("90").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               ) As Object
        Try

            With mCONCEPTOS

                ' Concept 91 uses the same captured-only rule as concept 90.
                If .Item("91").Capturado = True Then
                    .Item("91").Total = .Item("91").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       ) As Object
        Try
            With mCONCEPTOS
                ' Unlike the captured concepts, the overdraft is always looked up, keyed by the
                ' trimmed worker key, the current sequence of the period and the period key, so
                ' any captured Cap1 is overwritten.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                ' The Total mirrors the looked-up value so later steps can read it like any other
                ' deduction.
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    ) As Object
        Try
            With mCONCEPTOS
                ' Cash payment is matched after trimming and upper-casing, so efectivo or Efectivo
                ' also count; every other payment type adjusts CHEQ instead of TOTA.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' The previous period's adjustment is added back before truncation, and Fix
                    ' drops the fraction toward zero. For example, TOTA 1234.56 plus a previous
                    ' adjustment of 0.30 gives 1234.86, so totaF is 1234. CInt throws for totals
                    ' outside the Integer range, which ends in the catch below.
                    Dim totaF As Integer = CInt(Fix(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                    ' The fraction removed from the net pay becomes the adjustment; in the example
                    ' AJUS is 0.86. For a negative sum such as -10.40, Fix gives -10 and AJUS is
                    ' -0.40.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - totaF
                    .Item("TOTA").Total = totaF
                    ' DEDU grows by the same fraction that TOTA lost, so net pay and deductions
                    ' stay consistent; DEDU must already hold the period's deductions.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' Same truncation as the cash branch, applied to the CHEQ total, with DEDU
                    ' taking up the fraction.
                    Dim totaF As Integer = CInt(Fix(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - totaF
                    .Item("CHEQ").Total = totaF
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    ) As Object
        Try
            Dim Redo As Double
            Dim totaF As Double

            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Rounding to whole units uses the .NET default of rounding halves to even, so
                    ' 1234.5 becomes 1234 and 1235.5 becomes 1236.
                    totaF = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference can be negative: 1234.67 rounds to 1235, leaving -0.33, which
                    ' lowers DEDU by 0.33.
                    Redo = .Item("TOTA").Total - totaF
                    ' Rounding the difference to two decimals strips floating point residue such
                    ' as -0.3299999 before it is stored.
                    Redo = Math.Round(Redo, 2)
                    .Item("REDO").Total = Redo
                    .Item("TOTA").Total = totaF
                    ' REDO is added to DEDU so the removed or added cents still show up among the
                    ' deductions.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                            ) As Object
        Try

            ' With three nested With blocks the leading dot refers to the period, so the period
            ' dates below come from mPERIODO.
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dias As Integer = 0
                        ' A captured day count always wins over the count taken from the absence
                        ' table.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            Dim dtSTART, dtEND As Date
                            ' Counting happens only when PagoVigencia is NO; with any other value
                            ' nothing is written and the concept keeps its earlier Cap1 and Total.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' Setting A selects the absence cutoff window of the period; any
                                ' other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dtSTART = .FechaCorteInicial
                                    dtEND = .FechaCorteFinal
                                Else
                                    dtSTART = .FechaInicial
                                    dtEND = .FechaFinal
                                End If

                                ' When the worker's last movement falls inside the window,
                                ' counting starts from that date, so absences recorded before it
                                ' in the same window are not counted.
                                If mTRABAJADOR.FechaUltimoMov >= dtSTART And mTRABAJADOR.FechaUltimoMov <= dtEND Then
                                    dtSTART = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The window bounds are written as dd/MM/yyyy text inside the
                                ' DataTable filter expression, and only rows of type F for this
                                ' worker's trimmed key match.
                                Dim Filtro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                                       "(fha194>='" & Format(dtSTART, "dd/MM/yyyy") & "' and fha194<='" & Format(dtEND, "dd/MM/yyyy") & "') and " & _
                                                       "(tipo ='F')"

                                Dim R() As DataRow = gdtFALTAS.Select(Filtro)

                                ' Each matching row counts as one day, so duplicate rows for the
                                ' same date are counted twice.
                                dias = R.Length

                                ' Workers whose payroll type key is 1 are capped at six days; for
                                ' example, 8 matching rows become 6. Other payroll types keep the
                                ' full count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                                    dias = 6
                                End If

                                ' Both Cap1 and Total hold the count so later formulas can read
                                ' either field.
                                mCONCEPTOS.Item("DIASF").Cap1 = dias
                                mCONCEPTOS.Item("DIASF").Total = dias

                            End If
                        End If
                    End With 'End mPeriodo
                End With ' mCONCEPTOS
            End With ' mTRABAJADOR

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    'SE AGREGO EL CONCEPTO DPXP 2.1.15.17.4
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                            ) As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dias As Integer = 0
                        ' A captured value takes precedence over the count from the absence table.
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim dtSTART, dtEND As Date
                            ' Unlike the unjustified absence count, there is no PagoVigencia check
                            ' here, so the days are counted under every setting; the window uses
                            ' the absence cutoff setting.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dtSTART = .FechaCorteInicial
                                dtEND = .FechaCorteFinal
                            Else
                                dtSTART = .FechaInicial
                                dtEND = .FechaFinal
                            End If

                            ' Counting starts from the last movement date when it falls inside the
                            ' window, as in the other day counts.
                            If mTRABAJADOR.FechaUltimoMov >= dtSTART And mTRABAJADOR.FechaUltimoMov <= dtEND Then
                                dtSTART = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Rows of type PP for this worker within the window are selected from
                            ' the general absences table.
                            Dim Filtro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                                   "(fha194>='" & Format(dtSTART, "dd/MM/yyyy") & "' and fha194<='" & Format(dtEND, "dd/MM/yyyy") & "') and " & _
                                                   "(tipo ='PP')"
                            Dim R() As DataRow = gdtAUSENTISMOSc.Select(Filtro)
                            ' Every matching row counts as one day, and this count has no six-day
                            ' cap for any payroll type.
                            dias = R.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = dias
                            mCONCEPTOS.Item("DPXP").Total = dias
                        End If
                    End With 'End mPeriodo
                End With ' mCONCEPTOS
            End With ' mTRABAJADOR

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                              ) As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dias As Integer = 0
                        ' A captured value overrides the count from the disability table.
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            Dim dtSTART, dtEND As Date
                            ' Disability days are counted only when PagoVigencia is NO; otherwise
                            ' the concept keeps its previous values.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' The disability cutoff setting chooses between the cutoff window
                                ' and the period dates, independently of the absence cutoff
                                ' setting.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    dtSTART = .FechaCorteInicial
                                    dtEND = .FechaCorteFinal
                                Else
                                    dtSTART = .FechaInicial
                                    dtEND = .FechaFinal
                                End If

                                ' Movement dates inside the window move its start forward, so
                                ' earlier disability rows are excluded.
                                If mTRABAJADOR.FechaUltimoMov >= dtSTART And mTRABAJADOR.FechaUltimoMov <= dtEND Then
                                    dtSTART = mTRABAJADOR.FechaUltimoMov
                                End If

                                Dim Filtro As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                                       "(FECHA>='" & Format(dtSTART, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtEND, "dd/MM/yyyy") & "') and " & _
                                                       "(tipo ='I') and (clasificacion = 'E')"

                                Dim R() As DataRow = gdtINCAPACIDADES.Select(Filtro)

                                dias = R.Length

                                ' Payroll type 1 is capped at six days, matching the absence count
                                ' rule.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                                    dias = 6
                                End If

                                ' Cap1 and Total both get the count so later steps can read either
                                ' one.
                                mCONCEPTOS.Item("DINCAP").Cap1 = dias
                                mCONCEPTOS.Item("DINCAP").Total = dias

                            End If
                        End If
                    End With 'End mPeriodo
                End With ' mCONCEPTOS
            End With ' mTRABAJADOR

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                            ) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dias As Integer = 0
                        ' A captured value overrides the count from the disability table.
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            Dim dtSTART, dtEND As Date
                            ' Days are counted only when PagoVigencia is NO; with any other value
                            ' nothing is written.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' The same disability cutoff setting as in the DINCAP count
                                ' chooses the date window.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    dtSTART = .FechaCorteInicial
                                    dtEND = .FechaCorteFinal
                                Else
                                    dtSTART = .FechaInicial
                                    dtEND = .FechaFinal
                                End If

                                ' A last movement date inside the window becomes the new start of
                                ' the count.
                                If mTRABAJADOR.FechaUltimoMov >= dtSTART And mTRABAJADOR.FechaUltimoMov <= dtEND Then
                                    dtSTART = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' This is the same disability table filter as DINCAP but with
                                ' classification M, so rows of classification E are never counted
                                ' here.
                                Dim Filtro As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                                       "(FECHA>='" & Format(dtSTART, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtEND, "dd/MM/yyyy") & "') and " & _
                                                       "(tipo ='I') and (clasificacion = 'M')"

                                Dim R() As DataRow = gdtINCAPACIDADES.Select(Filtro)

                                dias = R.Length

                                ' The six-day cap for payroll type 1 applies here too; for
                                ' example, 10 matching rows give 6 days.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                                    dias = 6
                                End If

                                ' The resulting count is stored in both Cap1 and Total for later
                                ' formulas.
                                mCONCEPTOS.Item("DIASM").Cap1 = dias
                                mCONCEPTOS.Item("DIASM").Total = dias

                            End If
                        End If
                    End With 'End mPeriodo
                End With ' mCONCEPTOS
            End With ' mTRABAJADOR

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
