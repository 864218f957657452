' Payroll concept formulas that, for one worker and one period, fill in the Total of entries in
' the shared CLS_COLLECTION_CONCEPTOS passed to every method, and for some concepts Cap1 as well.
' Most deduction concepts copy a captured amount. Hours not worked are priced from the worker's
' daily salary, and the overdraft amount is fetched through CLS_CONCEPTO.GetSobreGiro. The
' rounding step rewrites TOTA, REDO and DEDU, so it has to run after those totals exist. The
' day-count methods count rows for the worker in global DataTables (gdtFALTAS, gdtAUSENTISMOSc,
' gdtINCAPACIDADES) inside a date window chosen by settings in gPARAMS02, and every method catches
' its own exceptions and shows them in a MessageBox tagged with its name.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_CIS_506
Imports System.Math
Imports System.Data

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 78 takes its amount straight from capture: when the entry is flagged Capturado, Cap1
    ''' becomes Total; otherwise Total is left as it was, not reset to zero. mTRABAJADOR and
    ''' mPERIODO are not read here; the signature matches the other formula methods.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            ' The exception is shown to the user and not rethrown, so the caller continues with
            ' concept 78 possibly unset.
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-value copy as concept 78, under the key "78A", which is a separate entry in
    ''' the collection from "78".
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

    ''' <summary>
    ''' Same capture-only rule; an uncaptured entry keeps whatever Total it already had.
    ''' </summary>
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

    ''' <summary>
    ''' Captured Cap1 is copied to Total for key "82"; nothing is derived from the worker or the
    ''' period.
    ''' </summary>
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
    ''' Same copy rule under the alphanumeric key "84A", distinct from "84".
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


    ''' <summary>
    ''' Concept 69 follows the same capture-only copy; the check is on Capturado, not on Cap1 being
    ''' nonzero, so a captured zero sets Total to 0.
    ''' </summary>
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
    ''' Prices hours not worked for concept 77. Total is zeroed first, so unlike the plain copy
    ''' formulas an uncaptured entry ends at 0 rather than keeping a prior value. When captured, a
    ''' nonzero Cap1 is multiplied by SueldoDiario / 8, and a nonzero Cap2 then replaces that with a
    ''' fixed amount. Example: SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150; if Cap2 is 200 as
    ''' well, Total ends at 200.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    mCONCEPTOS.Item("77").Total = 0

                    If mCONCEPTOS.Item("77").Capturado Then

                        ' .SueldoDiario resolves against mTRABAJADOR, the innermost With target;
                        ' mCONCEPTOS is written out in full because its own With is hidden by the
                        ' inner one.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1

                        ' Checked after Cap1 so Cap2 wins when both are set; with both zero, Total
                        ' stays at the 0 set above.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2

                    End If

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 of concept 85 into Total; without capture Total is untouched.
    ''' </summary>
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

    ''' <summary>
    ''' Same capture-only copy for concept 87.
    ''' </summary>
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


    ''' <summary>
    ''' Copies captured Cap1 into Total for key "90"; d_91 below does the same for key "91", each
    ''' entry independent of the other.
    ''' </summary>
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
    ''' The overdraft for concept 99 is looked up on every run regardless of Capturado, so any
    ''' captured Cap1 is overwritten. The lookup passes the worker key trimmed of surrounding
    ''' spaces, the period's current sequence and the period key, and Total then mirrors the
    ''' returned Cap1.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                    mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1

                    Dim SueUno As Double

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cash rounding applies only when TipoPago, trimmed and upper-cased, equals "EFECTIVO"; for
    ''' any other payment type TOTA, REDO and DEDU are left untouched. It reads TOTA.Total, so it
    ''' must run after that total is computed.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    Dim mTOTA, mREDO As Double

                    ' Math.Round with 0 digits uses the .NET default midpoint rule (to even), so
                    ' 1234.50 becomes 1234 while 1235.50 becomes 1236.
                    mTOTA = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is what rounding removes from TOTA: 1234.56 gives mTOTA 1235
                    ' and mREDO -0.44; 1234.40 gives 1234 and 0.40.
                    mREDO = .Item("TOTA").Total - mTOTA

                    ' Rounding the difference to two decimals strips floating-point residue left
                    ' by the subtraction, such as -0.44000000000005 becoming -0.44.
                    mREDO = Math.Round(mREDO, 2)

                    .Item("REDO").Total = mREDO
                    .Item("TOTA").Total = mTOTA

                    ' DEDU moves by the same signed amount as REDO: -0.44 lowers DEDU by 0.44, and
                    ' 0.40 raises it by 0.40.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bonus days for DAGU come only from capture; with Capturado false, Total is left unchanged.
    ''' The outer With blocks are not referenced, because the innermost With makes .Item refer to
    ''' mCONCEPTOS.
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

    ''' <summary>
    ''' Same capture-only rule for DPTU days; no count is derived from tables when the entry is not
    ''' captured.
    ''' </summary>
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
    ''' Counts unjustified absence days for DIASF. A captured Cap1 wins. Otherwise the count is
    ''' computed only when gPARAMS02.PagoVigencia is "NO"; for any other setting, Cap1 and Total are
    ''' left as they were. Being Overridable, a derived class can replace this counting rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        Dim Cantidad As Integer
                        Dim mFiltro As String
                        Dim FaltasConsultaTipo As System.Data.DataRow()
                        Dim FechaIni, FechaFin As System.DateTime

                        Cantidad = 0

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' TipoCorteAusentismo "A" selects the period's cut-off window
                                ' (FechaCorteInicial to FechaCorteFinal); any other value uses
                                ' FechaInicial to FechaFinal. The leading-dot members resolve
                                ' against mPERIODO, the innermost With target.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaIni = mPERIODO.FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaIni = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If

                                ' If the worker's last movement date falls inside the window,
                                ' counting starts from that date, so earlier absences are dropped;
                                ' a date outside the window leaves the start unchanged. Both
                                ' bounds are inclusive.
                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                    FechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Filter for DataTable.Select: rows whose cve146 matches the
                                ' trimmed worker key, whose fha194 lies between the two bounds
                                ' written as dd/MM/yyyy text, and whose tipo is 'F'.
                                mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaIni, "dd/MM/yyyy") & "' and " &
                                          "fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                                FaltasConsultaTipo = gdtFALTAS.Select(mFiltro)
                                ' Each matching row counts as one day, so two rows with the same
                                ' date count twice.
                                Cantidad = FaltasConsultaTipo.Length

                                ' The count is capped at 6 only when the trimmed ClaveTipoNomina
                                ' is "1": 8 matching rows give 6, while other payroll types keep
                                ' 8.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cantidad > 6 Then Cantidad = 6

                                ' Cap1 is written as well as Total, so later formulas reading
                                ' either field see the computed count.
                                mCONCEPTOS.Item("DIASF").Cap1 = Cantidad
                                mCONCEPTOS.Item("DIASF").Total = Cantidad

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
    ''' Paternity leave days for DPXP follow the same capture-first rule and date window as DIASF,
    ''' with two differences. There is no PagoVigencia check, so the count runs whenever the entry
    ''' is not captured, and no cap is applied. Rows come from gdtAUSENTISMOSc with tipo 'PP'.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        Dim Cantidad As Integer
                        Cantidad = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            Dim mFiltro As String
                            Dim DiasNominaConsulta As System.Data.DataRow()

                            Dim FechaIni, FechaFin As System.DateTime

                            ' The window follows TipoCorteAusentismo, the absence setting, not
                            ' TipoCorteIncapacidades.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaIni = mPERIODO.FechaCorteInicial
                                FechaFin = .FechaCorteFinal
                            Else
                                FechaIni = .FechaInicial
                                FechaFin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                FechaIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaIni, "dd/MM/yyyy") & "' and " &
                                "fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' The result is the number of rows returned: 3 'PP' rows inside the
                            ' window set both Cap1 and Total to 3.
                            DiasNominaConsulta = gdtAUSENTISMOSc.Select(mFiltro)
                            Cantidad = DiasNominaConsulta.Length

                            mCONCEPTOS.Item("DPXP").Cap1 = Cantidad
                            mCONCEPTOS.Item("DPXP").Total = Cantidad

                        End If

                    End With

                End With


            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sickness incapacity days for DINCAP. A captured Cap1 wins; otherwise counting happens only
    ''' when PagoVigencia is "NO". The window follows TipoCorteIncapacidades, and rows come from
    ''' gdtINCAPACIDADES, matched on CLAVE_TRABAJADOR and FECHA with tipo 'I' and clasificacion 'E'.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO
                        Dim Cantidad As Integer

                        Cantidad = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mFiltro As String
                                Dim DiasNominaConsulta As System.Data.DataRow()

                                Dim FechaIni, FechaFin As System.DateTime

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaIni = mPERIODO.FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaIni = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                    FechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                mFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaIni, "dd/MM/yyyy") & "' and " &
                                          "FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and " &
                                          "(clasificacion = 'E')"
                                DiasNominaConsulta = gdtINCAPACIDADES.Select(mFiltro)
                                Cantidad = DiasNominaConsulta.Length

                                ' .Categoria resolves against mPERIODO, the innermost With target,
                                ' not against mTRABAJADOR. A first letter "S" caps the count at 6.
                                ' A first letter "Q", together with the worker's CategoriaFactor
                                ' "C" and PagoConfianza set, caps it at 15. Example: 20 rows give
                                ' 6 for an "S" category, 15 when all the "Q" conditions hold, and
                                ' 20 otherwise.
                                If Mid(.Categoria, 1, 1) = "S" And Cantidad > 6 Then Cantidad = 6
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Cantidad > 15 Then Cantidad = 15


                                mCONCEPTOS.Item("DINCAP").Cap1 = Cantidad
                                mCONCEPTOS.Item("DINCAP").Total = Cantidad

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
    ''' Maternity incapacity days for DIASM. The flow, window setting and caps are those of DINCAP,
    ''' and only rows with clasificacion 'M' are counted.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO
                        Dim Cantidad As Integer

                        Cantidad = 0

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mFiltro As String
                                Dim DiasNominaConsulta As System.Data.DataRow()

                                Dim FechaIni, FechaFin As System.DateTime

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaIni = mPERIODO.FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaIni = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                    FechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                mFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaIni, "dd/MM/yyyy") & "' and " &
                                          "FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and " &
                                          "(clasificacion = 'M')"
                                DiasNominaConsulta = gdtINCAPACIDADES.Select(mFiltro)
                                Cantidad = DiasNominaConsulta.Length

                                ' The same two caps as DINCAP, again reading .Categoria from
                                ' mPERIODO through the innermost With.
                                If Mid(.Categoria, 1, 1) = "S" And Cantidad > 6 Then Cantidad = 6
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Cantidad > 15 Then Cantidad = 15

                                mCONCEPTOS.Item("DIASM").Cap1 = Cantidad
                                mCONCEPTOS.Item("DIASM").Total = Cantidad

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
    ''' Work-risk incapacity days for DIAST. The flow, window setting and caps are those of DINCAP,
    ''' and only rows with clasificacion 'T' are counted.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        Dim Cantidad As Integer
                        Cantidad = 0

                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mFiltro As String
                                Dim DiasNominaConsulta As System.Data.DataRow()

                                Dim FechaIni, FechaFin As System.DateTime

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaIni = mPERIODO.FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaIni = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                    FechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                mFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaIni, "dd/MM/yyyy") & "' and " &
                                          "FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and " &
                                          "(clasificacion = 'T')"
                                ' With no rows for the worker in the window, Select returns an
                                ' empty array, and Cap1 and Total both become 0, replacing any
                                ' earlier value.
                                DiasNominaConsulta = gdtINCAPACIDADES.Select(mFiltro)
                                Cantidad = DiasNominaConsulta.Length

                                If Mid(.Categoria, 1, 1) = "S" And Cantidad > 6 Then Cantidad = 6
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Cantidad > 15 Then Cantidad = 15

                                mCONCEPTOS.Item("DIAST").Cap1 = Cantidad
                                mCONCEPTOS.Item("DIAST").Total = Cantidad

                            End If

                        End If

                    End With

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function


End Class
