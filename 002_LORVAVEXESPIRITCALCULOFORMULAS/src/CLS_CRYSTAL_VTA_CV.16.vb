' Fills in individual pay concepts for one worker and one period by reading and writing items of
' the shared concept collection, keyed by concept code such as "77", "TOTA" or "DIASF". Every
' method takes the same worker, period and collection arguments and returns no value of its own;
' its result is left in the item's Total, and some methods also store the derived figure in Cap1.
' Most methods honour a manually captured value first, copying Cap1 into Total when Capturado is
' set. Only otherwise do they derive a figure from worker data, period dates, global parameters or
' the global absence and incapacity tables. Some results read other items' totals, so call order
' matters: "DNOM" must be computed before d_77_CUOTA_SINDICAL_MUSICOS_, and "TOTA" and "DEDU"
' before the rounding step. Any exception is shown in a message box and swallowed, so the run
' carries on with the item left as it was.
Imports System.Math
Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept "77" for workers whose type code starts with "SM". Companies "001" and "002"
    ''' get 5% of the daily wage times the "DNOM" total, and company "004" gets a flat 284. Example:
    ''' SueldoDiario 400 and DNOM 7 give 400 × 0.05 × 7 = 140. For any other worker type or company,
    ''' Total is not touched and keeps whatever value the item already had.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured value wins outright; Exit Function skips the type and company
                    ' checks entirely.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                        Exit Function
                    End If
                    ' Mid takes the first two characters of the trimmed type, so "SM" and any
                    ' longer code starting with "SM" both qualify; a shorter string simply fails
                    ' the comparison.
                    If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' Reads DNOM's current Total, so this gives a meaningful figure only
                            ' once the DNOM item has been computed earlier in the run.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        ' The company checks are separate If blocks rather than ElseIf, but the
                        ' codes are mutually exclusive, so at most one of them assigns.
                        If .ClaveCompania.Trim = "004" Then
                            mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as the other copy-only methods below: the captured amount becomes the Total,
    ''' and when nothing was captured the Total is left unchanged rather than reset to zero.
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
    ''' Also writes concept "77", the same item d_77_CUOTA_SINDICAL_MUSICOS_ writes, so if both run
    ''' in one calculation the later call decides the final Total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset first so that an uncaptured item ends at 0 instead of carrying a value
                    ' from an earlier calculation, unlike the copy-only methods in this class.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is read as hours: the daily wage divided by 8 gives an hourly rate.
                        ' Example: SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 = 150.
                        If Not mCONCEPTOS.Item("77").Cap1 = 0 Then
                            mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' A non-zero Cap2 is taken as a ready amount and replaces the hours-based
                        ' figure, so when both are captured Cap2 wins.
                        If Not mCONCEPTOS.Item("77").Cap2 = 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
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
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado: Cap1 is always overwritten with the amount returned by
    ''' CLS_CONCEPTO.GetSobreGiro, and Total mirrors it.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside With mPERIODO, .SecuenciaActual and .Clave are the period's
                        ' fields. The worker key is written out in full to keep it distinct from
                        ' the period's Clave.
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
    ''' Applies only to workers paid "EFECTIVO", compared case-insensitively after trimming. It
    ''' rounds the net total "TOTA" to whole units and moves the removed fraction into "REDO" and
    ''' "DEDU". It must run after TOTA and DEDU hold their final values.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to the even neighbour, so 1234.5
                    ' becomes 1234 and 1235.5 becomes 1236.
                    Dim mTotal As Double = System.Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the original minus the rounded value: 1234.40 gives +0.40,
                    ' and 1234.56 rounds to 1235 and gives −0.44. Rounding it to 2 decimals
                    ' removes floating-point noise from the subtraction.
                    Dim mRedondeo As Double = .Item("TOTA").Total - mTotal
                    mRedondeo = Math.Round(mRedondeo, 2)
                    .Item("REDO").Total = mRedondeo
                    .Item("TOTA").Total = mTotal
                    ' Deductions change by the same signed amount that TOTA lost or gained, so a
                    ' rounded-up total lowers DEDU and a rounded-down total raises it.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The DAGU day count comes only from capture; nothing is computed when Capturado is false. The
    ''' worker and period With blocks are not used by the body.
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
    ''' Same capture-only rule as DAGU: without a captured value, DPTU's Total stays as it was.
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
    ''' Counts unjustified absence days ("F" rows in gdtFALTAS) for the worker within the period
    ''' window, unless a value was captured. It is Overridable, so a derived formula class can
    ''' replace the rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASF As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            ' When PagoVigencia is anything other than "NO", neither Cap1 nor
                            ' Total is written, so DIASF keeps its previous value.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' "A" selects the period's cut-off dates; any other value uses the
                                ' period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                    mFechaInicial = .FechaInicial
                                    mFechaFinal = .FechaFinal
                                End If

                                ' A last movement date inside the window moves the start to that
                                ' date, so absences before it are not counted. Example: a window
                                ' from the 1st to the 15th with a last movement on the 10th counts
                                ' only days 10 to 15.
                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The DataTable.Select filter matches the worker key, a date
                                ' between the two bounds formatted as day/month/year, and type
                                ' "F"; both bounds are inclusive.
                                Dim vfiltro1 As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                                        "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " &
                                                        "(tipo ='F')"
                                Dim vAusentimos() As DataRow = MOD_TABLAS.gdtFALTAS.Select(vfiltro1)

                                ' Each matching row counts as one day, so the count is the number
                                ' of rows found, and zero when none match.
                                mDIASF = vAusentimos.Length
                                ' Payroll type "1" caps the count at 6, so 8 matching rows become
                                ' 6; other payroll types keep the raw count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIASF > 6 Then mDIASF = 6

                                ' Storing the count in Cap1 as well as Total lets later steps read
                                ' the derived figure the same way as a captured one.
                                mCONCEPTOS.Item("DIASF").Cap1 = mDIASF
                                mCONCEPTOS.Item("DIASF").Total = mDIASF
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
    ''' Counts paternity leave rows ("PP" in gdtAUSENTISMOSc) in the window. Unlike the absence and
    ''' incapacity counts, it does not check PagoVigencia and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDPXP As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            ' Uses the same cut-off setting, TipoCorteAusentismo, as the
                            ' unjustified-absence count, so both are measured over the same
                            ' window.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            Dim vfiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            Dim vAusentimos2() As DataRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(vfiltro)

                            mDPXP = vAusentimos2.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = mDPXP
                            mCONCEPTOS.Item("DPXP").Total = mDPXP
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts incapacity rows of classification "E" in gdtINCAPACIDADES.
    ''' c_DIASM_DiasIncapacidadMaternidad follows the same steps with classification "M".
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDINCAP As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mFechaInicial As Date
                                Dim mFechaFinal As Date
                                ' The window follows TipoCorteIncapacidades, a separate setting
                                ' from the absence cut-off, so absences and incapacities may be
                                ' counted over different date ranges in the same run.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                    mFechaInicial = .FechaInicial
                                    mFechaFinal = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' This table is filtered on CLAVE_TRABAJADOR and FECHA rather than
                                ' the cve146/fha194 columns used for absences, and also on
                                ' clasificacion.
                                Dim vfiltroA As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                                        "(FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " &
                                                        "(tipo ='I') and (clasificacion = 'E')"
                                Dim vAusentimos As DataRow() = MOD_TABLAS.gdtINCAPACIDADES.Select(vfiltroA) 'trae todos los días de incapacidad del trabajador

                                mDINCAP = vAusentimos.Length
                                ' A category starting with "S" caps the count at 6 days, so 9 rows
                                ' become 6.
                                If Mid(.Categoria, 1, 1) = "S" And mDINCAP > 6 Then mDINCAP = 6
                                ' For categories starting with "Q", the 15-day cap applies only
                                ' when CategoriaFactor is "C" and PagoConfianza is on; otherwise
                                ' the raw count stands. VB's And evaluates all three conditions
                                ' regardless of the first result.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If mDINCAP > 15 Then mDINCAP = 15 'no paga mas de 15 días
                                End If

                                mCONCEPTOS.Item("DINCAP").Cap1 = mDINCAP
                                mCONCEPTOS.Item("DINCAP").Total = mDINCAP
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
                        Dim mDIASM As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            ' As with the other counts, a PagoVigencia other than "NO" leaves
                            ' DIASM unwritten and keeps its previous Total.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mFechaInicial As Date
                                Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                    mFechaInicial = .FechaInicial
                                    mFechaFinal = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                Dim vfiltroA As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                                        "(FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " &
                                                        "(tipo ='I') and (clasificacion = 'M')"
                                Dim vAusentimos As DataRow() = MOD_TABLAS.gdtINCAPACIDADES.Select(vfiltroA)

                                mDIASM = vAusentimos.Length

                                If Mid(.Categoria, 1, 1) = "S" And mDIASM > 6 Then mDIASM = 6

                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If mDIASM > 15 Then mDIASM = 15 'no paga mas de 15 días
                                End If

                                mCONCEPTOS.Item("DIASM").Cap1 = mDIASM
                                mCONCEPTOS.Item("DIASM").Total = mDIASM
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
