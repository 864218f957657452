' Computes per-worker concept amounts and day counts by writing into the shared concept collection
' passed to each function, looked up by concept key. Most functions only honour a manually
' captured value: when the entry is flagged Capturado its Cap1 is copied into Total, otherwise the
' entry is left untouched. A few derive values instead: union dues from daily salary, hours not
' worked, an overdraft fetched through CLS_CONCEPTO, cash rounding that adjusts TOTA and DEDU, and
' absence or incapacity day counts taken from global DataTables filtered by a date window that
' gPARAMS02 chooses. Call order matters because some functions read totals produced elsewhere:
' DNOM must be set before the union dues, and TOTA and DEDU before rounding. Exceptions are caught
' per function and shown in a message box, so the remaining calculations still run.
Imports CONSTANTES = LORVAVEX.ESPIRIT.CALCULO.CONSTANTES
Imports DALC = MINETRA.BASEDATOS.DALC
Imports NET = MINETRA.NET
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Windows.Forms
Imports Microsoft.Office.Interop

Partial Public Class CLS_IXNOMEX_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Writes concept 77 as union dues. A captured value wins. Otherwise only workers whose
    ''' TipoTrabajador starts with "SM" get an amount, and which amount depends on ClaveCompania.
    ''' For any other company, or any other worker type, Total keeps whatever value it already had.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR = mTRABAJADOR
                ' Captured means the amount was entered by hand, so Cap1 is used as is and no
                ' formula applies.
                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                Else
                    ' Mid takes the first two characters of the trimmed type. A shorter string
                    ' yields what is there and simply fails the comparison.
                    If Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If oTRABAJADOR.ClaveCompania.Trim = "001" Or oTRABAJADOR.ClaveCompania.Trim = "002" Then
                            ' Five percent of the daily salary times the DNOM total. For example,
                            ' SueldoDiario 400 and DNOM 15 give 400 * 0.05 * 15 = 300. DNOM must
                            ' already be computed, or a stale or zero total is used.
                            .Item("77").Total = oTRABAJADOR.SueldoDiario * 0.05 * .Item("DNOM").Total
                        End If
                        If oTRABAJADOR.ClaveCompania.Trim = "004" Then
                            ' Company 004 pays a fixed amount that does not depend on salary or
                            ' days.
                            .Item("77").Total = 284
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            ' The message carries the function name so the failing concept can be identified. Any
            ' value written before the exception stays in the collection, and nothing is rethrown.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only pattern: Total takes Cap1 when the entry is flagged Capturado, and is
    ''' otherwise left as it was rather than reset to zero. The other functions below that only copy
    ''' Cap1 follow the same rule for their own key.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " + ex.Message)
        End Try
    End Function
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " + ex.Message)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " + ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " + ex.Message)
        End Try
    End Function
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " + ex.Message)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " + ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " + ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " + ex.Message)
        End Try
    End Function
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only rule for key 69. This function only fills the value and does no
    ''' calculation.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " + ex.Message)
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
            MessageBox.Show("d_73_CuotaEMME_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Also writes concept 77, the same entry that d_77_CUOTA_SINDICAL_MUSICOS_ fills, so whichever
    ''' of the two runs later decides its Total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR = mTRABAJADOR
                ' Reset first, so a non-captured entry, or one with both captures at zero, ends at
                ' 0 instead of keeping an earlier value.
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    ' Cap1 is read as hours. The hourly rate is the daily salary over 8, so
                    ' SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                    If Not .Item("77").Cap1 = 0 Then
                        .Item("77").Total = oTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    End If
                    ' A non-zero Cap2 is treated as a direct amount and replaces the hours-based
                    ' figure, so Cap2 takes precedence when both are filled.
                    If Not .Item("77").Cap2 = 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " + ex.Message)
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
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + ex.Message)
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
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + ex.Message)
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
            MessageBox.Show("d_87_FONDO_FIJO_ : " + ex.Message)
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
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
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
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado. Cap1 is always overwritten with the overdraft looked up for this worker
    ''' key, the period's current sequence and the period key, and Total mirrors it. A hand-entered
    ''' value here does not survive the calculation.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR = mTRABAJADOR
                Dim oPERIODO = mPERIODO
                Dim resultado As Double
                .Item("99").Cap1 =
                    CLS_CONCEPTO.GetSobreGiro(oTRABAJADOR.Clave.Trim, oPERIODO.SecuenciaActual, oPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net total to whole units for cash-paid workers only. The removed fraction is
    ''' recorded in REDO and folded into DEDU. Non-cash workers leave TOTA, REDO and DEDU untouched,
    ''' including any earlier REDO value.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The comparison is case-insensitive and ignores surrounding spaces, so " efectivo
                ' " also matches.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode uses round-half-to-even, so 1234.5 becomes 1234
                    ' while 1235.5 becomes 1236.
                    Dim tota As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the amount removed by rounding. For TOTA 1234.56, tota is
                    ' 1235 and the difference is -0.44. For 1234.40 it is +0.40.
                    Dim redo As Double = .Item("TOTA").Total - tota
                    ' Rounding to two places strips binary floating-point noise left by the
                    ' subtraction, such as -0.4399999.
                    redo = Math.Round(redo, 2)
                    .Item("REDO").Total = redo
                    .Item("TOTA").Total = tota
                    ' DEDU changes by the same signed difference, so rounding up lowers deductions
                    ' and rounding down raises them. This must follow the TOTA and DEDU
                    ' calculations, or those would overwrite the adjustment.
                    .Item("DEDU").Total += .Item("REDO").Total
                    Exit Function
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-only for the DAGU day count. The worker and period locals take no part in the
    ''' result.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR = mTRABAJADOR
            Dim oPERIODO = mPERIODO
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Captured-only for the DPTU day count. When not captured, the entry keeps its prior value.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR = mTRABAJADOR
            Dim oPERIODO = mPERIODO
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days for the worker in the current window. A captured value takes
    ''' precedence. The computed count is written to both Cap1 and Total, so later readers of Cap1
    ''' see it as if it had been entered.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS = mCONCEPTOS
            Dim oPERIODO = mPERIODO
            Dim busca As String
            Dim datos() As DataRow
            Dim dias As Integer = 0
            Dim fechai As Date
            Dim fechaf As Date
            With oCONCEPTOS
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    ' Counting happens only when PagoVigencia is "NO". With any other setting
                    ' nothing is written, and Cap1 and Total keep their previous values.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Setting "A" uses the period's cut-off dates, and any other value uses
                        ' the period's own start and end dates. TipoCorteAusentismo governs this
                        ' window, while the incapacity counts use TipoCorteIncapacidades.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechai = oPERIODO.FechaCorteInicial
                            fechaf = oPERIODO.FechaCorteFinal
                        Else
                            fechai = oPERIODO.FechaInicial
                            fechaf = oPERIODO.FechaFinal
                        End If
                        ' A last movement date inside the window moves the start forward, so days
                        ' before that movement are not counted. A date outside the window leaves
                        ' it unchanged.
                        If oTRABAJADOR.FechaUltimoMov >= fechai And oTRABAJADOR.FechaUltimoMov <= fechaf Then
                            fechai = oTRABAJADOR.FechaUltimoMov
                        End If
                        ' Builds a DataTable.Select filter on the worker key column cve146, the
                        ' date column fha194 between the two bounds (inclusive, formatted
                        ' dd/MM/yyyy), and record type 'F'.
                        busca = "(cve146='" + oTRABAJADOR.Clave.Trim + "') and " +
                           "(fha194>='" + Format(fechai, "dd/MM/yyyy") + "' and fha194<='" + Format(fechaf, "dd/MM/yyyy") + "') and (tipo ='F')"
                        datos = gdtFALTAS.Select(busca)
                        ' Each matching row adds one to the count. No rows give 0.
                        dias = datos.Length
                        ' Only payrolls of type "1" are capped at 6 days. For example, 8 matching
                        ' rows become 6 there but stay 8 for other types.
                        If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then dias = 6
                        .Item("DIASF").Cap1 = dias
                        .Item("DIASF").Total = dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity leave days. Unlike the other counters it runs whether or not PagoVigencia
    ''' is "NO", and it applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS = mCONCEPTOS
            Dim oPERIODO = mPERIODO
            Dim busca As String
            Dim datos() As DataRow
            Dim dias As Integer = 0
            Dim fechai As Date
            Dim fechaf As Date
            With oCONCEPTOS
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    ' The window follows the absence cut-off setting, the same as the unjustified
                    ' absence count.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechai = oPERIODO.FechaCorteInicial
                        fechaf = oPERIODO.FechaCorteFinal
                    Else
                        fechai = oPERIODO.FechaInicial
                        fechaf = oPERIODO.FechaFinal
                    End If
                    If oTRABAJADOR.FechaUltimoMov >= fechai And oTRABAJADOR.FechaUltimoMov <= fechaf Then
                        fechai = oTRABAJADOR.FechaUltimoMov
                    End If
                    ' Same filter shape as the absence count, but with type 'PP', and it is run
                    ' against gdtAUSENTISMOSc instead of gdtFALTAS.
                    busca = "(cve146='" + oTRABAJADOR.Clave.Trim + "') and " +
                       "(fha194>='" + Format(fechai, "dd/MM/yyyy") + "' and fha194<='" + Format(fechaf, "dd/MM/yyyy") + "') and (tipo ='PP')"
                    datos = gdtAUSENTISMOSc.Select(busca)
                    dias = datos.Length
                    .Item("DPXP").Cap1 = dias
                    .Item("DPXP").Total = dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general incapacity days from gdtINCAPACIDADES. It takes a captured value first,
    ''' counts only when PagoVigencia is "NO", and caps the result by period category.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS = mCONCEPTOS
            Dim oPERIODO = mPERIODO
            Dim busca As String
            Dim datos() As DataRow
            Dim dias As Integer = 0
            Dim fechai As Date
            Dim fechaf As Date
            With oCONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' The window uses the incapacity cut-off setting, which can differ from
                        ' the one used for absences.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fechai = oPERIODO.FechaCorteInicial
                            fechaf = oPERIODO.FechaCorteFinal
                        Else
                            fechai = oPERIODO.FechaInicial
                            fechaf = oPERIODO.FechaFinal
                        End If
                        If oTRABAJADOR.FechaUltimoMov >= fechai And oTRABAJADOR.FechaUltimoMov <= fechaf Then
                            fechai = oTRABAJADOR.FechaUltimoMov
                        End If
                        ' The incapacity table uses different column names: CLAVE_TRABAJADOR for
                        ' the worker and FECHA for the date. Type 'I' with classification 'E'
                        ' selects the general category.
                        busca = "(CLAVE_TRABAJADOR='" + oTRABAJADOR.Clave.Trim + "') and " +
                           "(FECHA>='" + Format(fechai, "dd/MM/yyyy") + "' and FECHA<='" + Format(fechaf, "dd/MM/yyyy") + "') and (tipo ='I') and (clasificacion = 'E')"
                        datos = gdtINCAPACIDADES.Select(busca)
                        dias = datos.Length
                        ' Periods whose category starts with "S" are capped at 6 days.
                        If Mid(oPERIODO.Categoria, 1, 1) = "S" And dias > 6 Then dias = 6
                        ' Periods starting with "Q" are capped at 15 only when the worker's factor
                        ' is "C" and PagoConfianza is on. For example, 18 rows become 15, while 9
                        ' rows stay 9. Without those conditions no cap applies.
                        If Mid(oPERIODO.Categoria, 1, 1) = "Q" And oTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And dias > 15 Then dias = 15
                        .Item("DINCAP").Cap1 = dias
                        .Item("DINCAP").Total = dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts maternity incapacity days with the same window, conditions and caps as the general
    ''' incapacity count. Only the classification filter differs.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS = mCONCEPTOS
            Dim oPERIODO = mPERIODO
            Dim busca As String
            Dim datos() As DataRow
            Dim dias As Integer = 0
            Dim fechai As Date
            Dim fechaf As Date
            With oCONCEPTOS
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fechai = oPERIODO.FechaCorteInicial
                            fechaf = oPERIODO.FechaCorteFinal
                        Else
                            fechai = oPERIODO.FechaInicial
                            fechaf = oPERIODO.FechaFinal
                        End If
                        If oTRABAJADOR.FechaUltimoMov >= fechai And oTRABAJADOR.FechaUltimoMov <= fechaf Then
                            fechai = oTRABAJADOR.FechaUltimoMov
                        End If
                        ' Classification 'M' in place of 'E' is the only change from the general
                        ' incapacity filter.
                        busca = "(CLAVE_TRABAJADOR='" + oTRABAJADOR.Clave.Trim + "') and " +
                           "(FECHA>='" + Format(fechai, "dd/MM/yyyy") + "' and FECHA<='" + Format(fechaf, "dd/MM/yyyy") + "') and (tipo ='I') and (clasificacion = 'M')"
                        datos = gdtINCAPACIDADES.Select(busca)
                        dias = datos.Length
                        If Mid(oPERIODO.Categoria, 1, 1) = "S" And dias > 6 Then dias = 6
                        If Mid(oPERIODO.Categoria, 1, 1) = "Q" And oTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And dias > 15 Then dias = 15
                        .Item("DIASM").Cap1 = dias
                        .Item("DIASM").Total = dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function

End Class
