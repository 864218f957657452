' Payroll formula methods for one worker in one period, each reading and writing concepts in the
' shared mCONCEPTOS collection by key. Most copy a captured amount (Cap1) into Total. Hours not
' worked are priced from the daily wage, overdraft is fetched through CLS_CONCEPTO.GetSobreGiro,
' and cash totals are rounded with the difference moved into REDO and DEDU, so that step needs
' TOTA and DEDU already computed. Absence and disability day counts come from global DataTables
' filtered by a date window built from the period and gPARAMS02. Each error is shown in a
' MessageBox and swallowed, leaving that concept's Total as it was.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.FORMULAS.VB
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.My.Resources
Imports System.Windows.Forms

Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO


    ''' <summary>
    ''' When concept "78" is captured, Total takes the captured Cap1; otherwise Total is left with
    ''' whatever value it already held. Any exception is caught, shown with the method name and not
    ''' rethrown, so the caller moves on to the next formula. No value is assigned to the function
    ''' result, so it returns Nothing.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_78 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_78 = .Item("78")
                If c_78.Capturado Then
                    c_78.Total = c_78.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule for key "78A". The worker and period arguments are not read; they keep the
    ''' three-argument signature shared by these formulas.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_78A As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_78A = .Item("78A")
                If c_78A.Capturado Then
                    c_78A.Total = c_78A.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "79": an uncaptured concept keeps its previous Total instead of being
    ''' reset to zero.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_79 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_79 = .Item("79")
                If c_79.Capturado Then
                    c_79.Total = c_79.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "80"; the amount is taken from Cap1 as entered, with no sign or range
    ''' check.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_80 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_80 = .Item("80")
                If c_80.Capturado Then
                    c_80.Total = c_80.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "81", following the same pattern as the methods above.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_81 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_81 = .Item("81")
                If c_81.Capturado Then
                    c_81.Total = c_81.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "82".
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_82 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_82 = .Item("82")
                If c_82.Capturado Then
                    c_82.Total = c_82.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "83".
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_83 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_83 = .Item("83")
                If c_83.Capturado Then
                    c_83.Total = c_83.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "84".
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_84 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_84 = .Item("84")
                If c_84.Capturado Then
                    c_84.Total = c_84.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "84A"; the key string must match the collection's key exactly,
    ''' including the letter suffix.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_84A As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_84A = .Item("84A")
                If c_84A.Capturado Then
                    c_84A.Total = c_84A.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "69".
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_69 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_69 = .Item("69")
                If c_69.Capturado Then
                    c_69.Total = c_69.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "73".
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_73 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_73 = .Item("73")
                If c_73.Capturado Then
                    c_73.Total = c_73.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_77 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_77 = .Item("77")
                With mTRABAJADOR
                    ' Total is reset first, so an uncaptured concept, or one captured with both
                    ' Cap1 and Cap2 at zero, ends at 0 rather than keeping an earlier value.
                    c_77.Total = 0
                    If c_77.Capturado Then
                        ' Cap1 is priced at SueldoDiario / 8 per unit, an eight-hour day. Example:
                        ' SueldoDiario 400 and Cap1 3 give 50 * 3 = 150.
                        If c_77.Cap1 <> 0 Then c_77.Total = (.SueldoDiario / 8) * c_77.Cap1
                        ' A non-zero Cap2 is a direct amount and overrides the Cap1 result because
                        ' it is applied second. Example: Cap1 3 and Cap2 200 give Total 200.
                        If c_77.Cap2 <> 0 Then c_77.Total = c_77.Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "85".
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_85 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_85 = .Item("85")
                If c_85.Capturado Then
                    c_85.Total = c_85.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "86".
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_86 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_86 = .Item("86")
                If c_86.Capturado Then
                    c_86.Total = c_86.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "87".
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_87 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_87 = .Item("87")
                If c_87.Capturado Then
                    c_87.Total = c_87.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "90".
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_90 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_90 = .Item("90")
                If c_90.Capturado Then
                    c_90.Total = c_90.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-copy for key "91", the same rule as the "90" method above.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_91 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                c_91 = .Item("91")
                If c_91.Capturado Then
                    c_91.Total = c_91.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    'Modificación para sobre giro dentro de la apliacion; Antes se hacia tabla
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C_99 As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                ' Unlike the capture-copy methods, this one ignores Capturado, so any captured
                ' amount is overwritten on each run.
                C_99 = .Item("99")
                With mTRABAJADOR
                    With mPERIODO
                        Dim valor As Double
                        ' The overdraft amount is looked up by the trimmed worker key, the
                        ' period's current sequence and the period key. It is stored in Cap1 so
                        ' that later readers of Cap1 see the same value as Total.
                        C_99.Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        C_99.Total = C_99.Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Rounding applies only to workers whose trimmed, upper-cased TipoPago is
                ' "EFECTIVO". For everyone else TOTA, REDO and DEDU are not touched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim TOTA0 As Double
                    Dim TOTA1 As Double
                    ' TOTA must already hold the final net total when this runs, since it is read
                    ' once and then replaced.
                    TOTA0 = .Item("TOTA").Total  '**redoneo
                    ' Math.Round with zero digits rounds a midpoint to the even whole number by
                    ' default. Example: 1234.50 gives 1234, while 1234.56 gives 1235.
                    TOTA1 = Math.Round(TOTA0, 0)
                    Dim REDO As Double
                    ' REDO is the original minus the rounded value, so it is negative when
                    ' rounding goes up. Example: 1234.56 - 1235 = -0.44; for 1234.50 it is +0.50.
                    REDO = TOTA0 - TOTA1
                    ' Rounding to two decimals removes floating-point residue from the
                    ' subtraction, such as -0.43999999.
                    REDO = Math.Round(REDO, 2)
                    ' REDO is stored before TOTA is overwritten; reversing the order would compute
                    ' the difference against the already rounded total and always give 0.
                    .Item("REDO").Total = REDO
                    .Item("TOTA").Total = TOTA1
                    ' Adding REDO to DEDU shifts deductions by the same difference removed from
                    ' TOTA. Example: -0.44 lowers DEDU by 0.44. DEDU must already be computed, or
                    ' a later recalculation would drop this adjustment.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo days come only from capture: a captured DAGU gets Total = Cap1, and an uncaptured
    ''' one keeps its existing Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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


    ''' <summary>
    ''' PTU days follow the same capture-only rule for DPTU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Delegates to the module function of the same name, passing the annual concepts collection as
    ''' well. This wrapper adds no Try/Catch of its own.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Call MOD_FUNCIONES.c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES with the same four arguments and no added error handling.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Call MOD_FUNCIONES.c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES with the same four arguments and no added error handling.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Call MOD_FUNCIONES.c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasF As Integer = 0
                        ' A captured value wins outright; the absence table is consulted only when
                        ' nothing was captured.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' The count is computed only when PagoVigencia is "NO". Otherwise an
                            ' uncaptured DIASF keeps its previous Cap1 and Total.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim ramoQuery As String
                                Dim foundRows() As DataRow
                                Dim FechaIni As Date
                                Dim FechaFin As Date
                                ' Cut type "A" counts over the period's cut dates; any other value
                                ' uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then   '**Tipo de corte Anterior
                                    FechaIni = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else    '** Corte Actual
                                    FechaIni = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                '*****
                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then FechaIni = mTRABAJADOR.FechaUltimoMov

                                '*****
                                ramoQuery = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and " & _
                                "(fha194>='" & Format(FechaIni, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='F')"
                                ' The filter matches rows on worker key (single quotes doubled so
                                ' the DataTable expression stays valid), fha194 within the window
                                ' and tipo 'F'. The result is the number of matching rows.
                                foundRows = MOD_TABLAS.gdtFALTAS.Select(ramoQuery)
                                DiasF = foundRows.Length
                                ' For payroll type "1" the count is capped at 6. Example: 8
                                ' matching rows give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasF > 6 Then DiasF = 6
                                ' Writing Cap1 as well as Total lets later formulas that read Cap1
                                ' see the computed count.
                                mCONCEPTOS.Item("DIASF").Cap1 = DiasF
                                mCONCEPTOS.Item("DIASF").Total = DiasF
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasF As Integer = 0
                        ' Paternity leave days: a captured DPXP wins; otherwise rows are counted
                        ' from the absences table.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim ramoQuery As String
                            Dim foundRows() As DataRow
                            Dim FechaIni As Date
                            Dim FechaFin As Date
                            ' Unlike DIASF there is no PagoVigencia check, so the count runs
                            ' whenever DPXP is not captured. The same absence cut type chooses the
                            ' window.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then   '**Tipo de corte Anterior
                                FechaIni = .FechaCorteInicial
                                FechaFin = .FechaCorteFinal
                            Else    '** Corte Actual
                                FechaIni = .FechaInicial
                                FechaFin = .FechaFinal
                            End If
                            '*****
                            If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then FechaIni = mTRABAJADOR.FechaUltimoMov

                            '*****
                            ramoQuery = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and " & _
                            "(fha194>='" & Format(FechaIni, "dd/MM/yyyy") & "' and " & _
                            "fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='PP')"
                            ' Rows of tipo 'PP' for this worker within the window are counted. No
                            ' cap is applied, so the full row count becomes Cap1 and Total.
                            foundRows = MOD_TABLAS.gdtAUSENTISMOSc.Select(ramoQuery)
                            DiasF = foundRows.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = DiasF
                            mCONCEPTOS.Item("DPXP").Total = DiasF

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasF As Integer = 0
                        ' General-illness disability days: a captured DINCAP wins; otherwise the
                        ' count is computed only when PagoVigencia is "NO".
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim ramoQuery As String
                                Dim foundRows() As DataRow
                                Dim FechaIni As Date
                                Dim FechaFin As Date
                                ' The window uses the disability cut type
                                ' (TipoCorteIncapacidades), which is separate from the absence cut
                                ' type.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then   '**Tipo de corte Anterior
                                    FechaIni = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else    '** Corte Actual
                                    FechaIni = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                '*****
                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then FechaIni = mTRABAJADOR.FechaUltimoMov
                                '*****
                                ramoQuery = "(CLAVE_TRABAJADOR='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and " & _
                                "(FECHA>='" & Format(FechaIni, "dd/MM/yyyy") & "' and " & _
                                "FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='I') and (clasificacion = 'E')"
                                ' Matches disability rows (tipo 'I') with classification 'E' for
                                ' this worker, using the CLAVE_TRABAJADOR and FECHA columns of the
                                ' disabilities table.
                                foundRows = MOD_TABLAS.gdtINCAPACIDADES.Select(ramoQuery)
                                DiasF = foundRows.Length
                                ' Periods whose category starts with "S" cap the count at 6.
                                ' Example: 9 rows give 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And DiasF > 6 Then DiasF = 6
                                ' Periods starting with "Q" cap at 15 only for CategoriaFactor "C"
                                ' with PagoConfianza on. Example: 17 rows give 15 under those
                                ' conditions and stay 17 otherwise.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And DiasF > 15 Then DiasF = 15 '*** Validación si es Confianza 2do pago
                                mCONCEPTOS.Item("DINCAP").Cap1 = DiasF
                                mCONCEPTOS.Item("DINCAP").Total = DiasF
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasF As Integer = 0
                        ' Maternity disability days follow the same flow as DINCAP: a capture
                        ' wins, and otherwise the count runs only when PagoVigencia is "NO".
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim ramoQuery As String
                                Dim foundRows() As DataRow
                                Dim FechaIni As Date
                                Dim FechaFin As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then   '**Tipo de corte Anterior
                                    FechaIni = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else    '** Corte Actual
                                    FechaIni = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                '*****
                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then FechaIni = mTRABAJADOR.FechaUltimoMov

                                '*****
                                ramoQuery = "(CLAVE_TRABAJADOR='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and " & _
                                "(FECHA>='" & Format(FechaIni, "dd/MM/yyyy") & "' and " & _
                                "FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='I') and (clasificacion = 'M')"
                                ' Same window and columns as DINCAP, but only rows with
                                ' classification 'M' are counted.
                                foundRows = MOD_TABLAS.gdtINCAPACIDADES.Select(ramoQuery)
                                DiasF = foundRows.Length
                                ' The same period-category caps as DINCAP apply: 6 for "S"
                                ' periods, and 15 for "Q" periods with a "C" factor when
                                ' PagoConfianza is on.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And DiasF > 6 Then DiasF = 6
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And DiasF > 15 Then DiasF = 15 '*** Validación si es Confianza 2do pago
                                mCONCEPTOS.Item("DIASM").Cap1 = DiasF
                                mCONCEPTOS.Item("DIASM").Total = DiasF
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
