' Computes payroll concept amounts for one worker in one period, with each concept stored in a
' collection keyed by code strings such as "78", "TOTA" or "DIASF". Most methods copy the captured
' amount Cap1 into Total when the concept is marked Capturado. Others derive Total from the
' worker's daily salary, from an overdraft lookup, or from counts of absence rows in the shared
' tables of MOD_TABLAS, filtered by date windows that the settings in gPARAMS02 choose. The
' rounding method reads and rewrites the TOTA and DEDU totals, so it only gives a meaningful
' result after those totals are filled. None of the methods sets a return value, so callers
' receive Nothing.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO

    ''' <summary>
    ''' Uses the pattern most methods here share: when the concept is Capturado, Total takes Cap1;
    ''' otherwise Total keeps whatever it already held. mTRABAJADOR and mPERIODO are not read. Any
    ''' exception is shown in a message box prefixed with the method name and then swallowed, so the
    ''' payroll run continues.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same copy-when-captured pattern as d_78_ESTACIONAMIENTO_, on concept "78A".
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " + ex.Message)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " + ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern on concept "81". An uncaptured concept keeps its previous Total rather than
    ''' being zeroed.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " + ex.Message)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " + ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " + ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " + ex.Message)
        End Try
    End Function
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same copy-when-captured pattern on concept "69"; the worker and period arguments are
    ''' ignored.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern on concept "73". mCONCEPTOS has no ByVal here, but VB passes it by value
    ''' anyway.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Values unworked hours for concept "77". Cap1 holds a number of hours, priced from the daily
    ''' salary over an eight-hour day. Cap2 holds a direct amount that takes precedence when it is
    ''' nonzero.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTrabajador = mTRABAJADOR
                ' Zeroing first means an uncaptured concept "77", or a captured one with both Cap1
                ' and Cap2 at zero, ends with Total 0 instead of a stale value. This differs from
                ' the other concepts here, which leave Total untouched.
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    If .Item("77").Cap1 <> 0 Then
                        ' Hourly rate is SueldoDiario / 8. For example, SueldoDiario 400 and Cap1
                        ' 3 give 50 * 3 = 150.
                        .Item("77").Total = (oTrabajador.SueldoDiario / 8) * .Item("77").Cap1
                    End If
                    ' Checked after the hours calculation, so a nonzero Cap2 overwrites it. For
                    ' example, Cap1 3 and Cap2 200 give Total 200, whatever the salary.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copy-when-captured pattern on concept "85".
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copy-when-captured pattern on concept "86".
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copy-when-captured pattern on concept "87".
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copy-when-captured pattern on concept "90".
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copy-when-captured pattern on concept "91".
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Ignores Capturado: concept "99" is always recomputed, so any captured Cap1 is replaced by
    ''' the looked-up overdraft.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTrabajador = mTRABAJADOR
                Dim oPeriodo = mPERIODO
                Dim lSobreGiro As Double

                ' Looks up the overdraft by trimmed worker key, the period's current sequence and
                ' the period key. The result goes into both Cap1 and Total, so code reading either
                ' sees the same figure.
                lSobreGiro = CLS_CONCEPTO.GetSobreGiro(oTrabajador.Clave.Trim, _
                                                       oPeriodo.SecuenciaActual, _
                                                       oPeriodo.Clave)

                .Item("99").Cap1 = lSobreGiro
                .Item("99").Total = .Item("99").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash-paid workers only, rounds the net total TOTA to whole units and books the removed
    ''' fraction as concept REDO, also adding it to the deductions total DEDU. Pay type is compared
    ''' after Trim and UCase, so "efectivo " matches too. Other pay types leave TOTA, REDO and DEDU
    ''' unchanged.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim dTotalSinCentavos As Double
                    ' Math.Round with no mode rounds halves to the even neighbour. For example,
                    ' 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    dTotalSinCentavos = Math.Round(.Item("TOTA").Total, 0)

                    Dim dCentavos As Double
                    ' The sign follows the rounding direction. For example, TOTA 1234.56 rounds to
                    ' 1235, giving -0.44; TOTA 1234.40 rounds to 1234, giving 0.40.
                    dCentavos = .Item("TOTA").Total - dTotalSinCentavos
                    ' Rounding to two decimals removes binary floating-point residue left by the
                    ' subtraction. Without it, REDO could carry tails such as 0.4399999.
                    dCentavos = Math.Round(dCentavos, 2)

                    ' REDO must be taken from the original TOTA before TOTA is overwritten on the
                    ' next line. Reversing these two steps would always yield zero cents.
                    .Item("REDO").Total = dCentavos
                    .Item("TOTA").Total = dTotalSinCentavos

                    ' The removed fraction is added to DEDU, so a positive remainder raises
                    ' deductions and a negative one lowers them. Using the 1234.56 example, DEDU
                    ' drops by 0.44 while TOTA rises by 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copy-when-captured pattern on concept "DAGU". The local copies of the worker and period are
    ''' never used.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            With mCONCEPTOS

                If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copy-when-captured pattern on concept "DPTU", with the same unused locals.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            With mCONCEPTOS

                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes an extra collection mANUALES and passes all four arguments to MOD_FUNCIONES under the
    ''' same name. There is no Try block here, so exceptions escaping that call reach this method's
    ''' caller.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Call MOD_FUNCIONES.c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES with the same four arguments, without local error handling.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Call MOD_FUNCIONES.c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES with the same four arguments, without local error handling.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Call MOD_FUNCIONES.c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function


#Region "Ausentismos"

    ''' <summary>
    ''' Counts unjustified absence days for concept DIASF. A captured Cap1 wins. Otherwise the count
    ''' is taken only when PagoVigencia is "NO"; for any other setting, Cap1 and Total are left as
    ''' they were. Being Overridable, a subclass can replace this count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTrabajador = mTRABAJADOR
            Dim osCONCEPTOS = mCONCEPTOS
            Dim oPeriodo = mPERIODO
            Dim nDiasFaltasInjustificadas As Integer = 0

            If osCONCEPTOS.Item("DIASF").Capturado Then
                osCONCEPTOS.Item("DIASF").Total = osCONCEPTOS.Item("DIASF").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim strFiltroFechas As String
                    Dim dtFechaDesde As Date
                    Dim dtFechaHasta As Date

                    ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value
                    ' uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtFechaDesde = oPeriodo.FechaCorteInicial
                        dtFechaHasta = oPeriodo.FechaCorteFinal
                    Else
                        dtFechaDesde = oPeriodo.FechaInicial
                        dtFechaHasta = oPeriodo.FechaFinal
                    End If

                    'Se modifica Periodo de evaluar de :
                    'Cuando existe baja y reingreso antes del inicio del periodo
                    'Ahora tomaremos la fecha de movimiento
                    If oTrabajador.FechaUltimoMov >= dtFechaDesde And oTrabajador.FechaUltimoMov <= dtFechaHasta Then
                        ' Moving the window start to the last movement date drops absences
                        ' recorded before a rehire that falls inside the window. A movement date
                        ' outside the window leaves it unchanged.
                        dtFechaDesde = oTrabajador.FechaUltimoMov
                    End If


                    ' The filter matches the trimmed worker key, an inclusive date range written
                    ' as dd/MM/yyyy, and row type 'F'.
                    strFiltroFechas = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(dtFechaDesde, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFechaHasta, "dd/MM/yyyy") & "') and (tipo ='F')"
                    Dim dr() As DataRow = MOD_TABLAS.gdtFALTAS.Select(strFiltroFechas)
                    ' Each matching row counts as one day, so the result is the number of matching
                    ' rows in gdtFALTAS.
                    nDiasFaltasInjustificadas = dr.Length

                    'REGLA DE NEGOCIO: En la nomina tipo 1
                    'los dias faltas dan un máximo de 6 faltas
                    If oTrabajador.ClaveTipoNomina.Trim = "1" And nDiasFaltasInjustificadas > 6 Then
                        ' For example, ten matching rows for a worker whose ClaveTipoNomina trims
                        ' to "1" give 6; other payroll types keep all ten.
                        nDiasFaltasInjustificadas = 6
                    End If


                    ' Both Cap1 and Total receive the computed count.
                    osCONCEPTOS.Item("DIASF").Cap1 = nDiasFaltasInjustificadas
                    osCONCEPTOS.Item("DIASF").Total = nDiasFaltasInjustificadas

                End If  'If gPARAMS02.PagoVigencia = "NO" Then
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts paternity-leave days for concept DPXP from gdtAUSENTISMOSc rows of type 'PP'. Unlike
    ''' the other absence counters, it runs regardless of PagoVigencia and applies no cap. It uses
    ''' the same TipoCorteAusentismo window and last-movement adjustment as DIASF.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTrabajador = mTRABAJADOR
            Dim osCONCEPTOS = mCONCEPTOS
            Dim oPeriodo = mPERIODO
            Dim nDiasPermisoPaternidad As Integer = 0
            If osCONCEPTOS.Item("DPXP").Capturado Then
                osCONCEPTOS.Item("DPXP").Total = osCONCEPTOS.Item("DPXP").Cap1
            Else

                Dim strFiltroFechas As String
                Dim dtFechaDesde As Date
                Dim dtFechaHasta As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtFechaDesde = oPeriodo.FechaCorteInicial
                    dtFechaHasta = oPeriodo.FechaCorteFinal
                Else
                    dtFechaDesde = oPeriodo.FechaInicial
                    dtFechaHasta = oPeriodo.FechaFinal
                End If

                'Se modifica Periodo de evaluar de :
                'Cuando existe baja y reingreso antes del inicio del periodo
                'Ahora tomaremos la fecha de movimiento
                If oTrabajador.FechaUltimoMov >= dtFechaDesde And oTrabajador.FechaUltimoMov <= dtFechaHasta Then
                    dtFechaDesde = oTrabajador.FechaUltimoMov
                End If

                ' The worker key is trimmed before comparison, and both date bounds are inclusive.
                strFiltroFechas = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(dtFechaDesde, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFechaHasta, "dd/MM/yyyy") & "') and (tipo ='PP')"
                Dim dr() As DataRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(strFiltroFechas)
                nDiasPermisoPaternidad = dr.Length


                osCONCEPTOS.Item("DPXP").Cap1 = nDiasPermisoPaternidad
                osCONCEPTOS.Item("DPXP").Total = nDiasPermisoPaternidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts sickness-incapacity days for concept DINCAP from gdtINCAPACIDADES, using rows of type
    ''' 'I' with classification 'E'. It only runs when the concept is not captured and PagoVigencia
    ''' is "NO".
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTrabajador = mTRABAJADOR
            Dim osCONCEPTOS = mCONCEPTOS
            Dim oPeriodo = mPERIODO
            Dim nIncapacidades As Integer = 0

            If osCONCEPTOS.Item("DINCAP").Capturado Then
                osCONCEPTOS.Item("DINCAP").Total = osCONCEPTOS.Item("DINCAP").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim strFiltroFechas As String
                    Dim dtFechaDesde As Date
                    Dim dtFechaHasta As Date

                    'Se calcula la fecha de inicio y fin del periodo, tomando en cuenta
                    ' el tipo de corte de incapacidades configurado

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dtFechaDesde = oPeriodo.FechaCorteInicial
                        dtFechaHasta = oPeriodo.FechaCorteFinal
                    Else
                        dtFechaDesde = oPeriodo.FechaInicial
                        dtFechaHasta = oPeriodo.FechaFinal
                    End If

                    'Se modifica Periodo de evaluar de :
                    'Cuando existe baja y reingreso antes del inicio del periodo
                    'Ahora tomaremos la fecha de movimiento
                    If oTrabajador.FechaUltimoMov >= dtFechaDesde And oTrabajador.FechaUltimoMov <= dtFechaHasta Then
                        dtFechaDesde = oTrabajador.FechaUltimoMov
                    End If

                    ' This table uses CLAVE_TRABAJADOR and FECHA columns instead of the cve146 and
                    ' fha194 columns queried for absences.
                    strFiltroFechas = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (FECHA>='" & Format(dtFechaDesde, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtFechaHasta, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    Dim dr() As DataRow = MOD_TABLAS.gdtINCAPACIDADES.Select(strFiltroFechas)
                    nIncapacidades = dr.Length

                    'REGLA DE NEGOCIO: No importa que tanto haga la incapacidad
                    ' un subempleado solo se paga 6 dias
                    If Mid(oPeriodo.Categoria, 1, 1) = "S" And nIncapacidades > 6 Then
                        nIncapacidades = 6
                    End If

                    'REGLA DE NEGOCIO: No importa que tanto haga la incapacidad
                    ' un personal de categoria Q, con factor de confianza, maximo 15 dias
                    If Mid(oPeriodo.Categoria, 1, 1) = "Q" And oTrabajador.CategoriaFactor = "C" _
                        And (gPARAMS02.PagoConfianza = True) _
                        And nIncapacidades > 15 Then
                        nIncapacidades = 15
                    End If


                    osCONCEPTOS.Item("DINCAP").Cap1 = nIncapacidades
                    osCONCEPTOS.Item("DINCAP").Total = nIncapacidades
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts maternity-incapacity days for concept DIASM. The window, guards and caps are the same
    ''' as in c_DINCAP_DiasIncapacidadEG, but the filter selects classification 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTrabajador = mTRABAJADOR
            Dim osCONCEPTOS = mCONCEPTOS
            Dim oPeriodo = mPERIODO
            Dim nIncapacidades As Integer = 0

            If osCONCEPTOS.Item("DIASM").Capturado Then
                osCONCEPTOS.Item("DIASM").Total = osCONCEPTOS.Item("DIASM").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim strFiltroFechas As String
                    Dim dtFechaDesde As Date
                    Dim dtFechaHasta As Date

                    'Se calcula la fecha de inicio y fin del periodo, tomando en cuenta
                    ' el tipo de corte de incapacidades configurado


                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dtFechaDesde = oPeriodo.FechaCorteInicial
                        dtFechaHasta = oPeriodo.FechaCorteFinal
                    Else
                        dtFechaDesde = oPeriodo.FechaInicial
                        dtFechaHasta = oPeriodo.FechaFinal
                    End If


                    'Se modifica Periodo de evaluar de :
                    'Cuando existe baja y reingreso antes del inicio del periodo
                    'Ahora tomaremos la fecha de movimiento
                    If oTrabajador.FechaUltimoMov >= dtFechaDesde And oTrabajador.FechaUltimoMov <= dtFechaHasta Then
                        dtFechaDesde = oTrabajador.FechaUltimoMov
                    End If

                    ' Only the classification 'M' distinguishes this filter from the sickness one.
                    strFiltroFechas = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (FECHA>='" & Format(dtFechaDesde, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtFechaHasta, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    Dim dr() As DataRow = MOD_TABLAS.gdtINCAPACIDADES.Select(strFiltroFechas)
                    nIncapacidades = dr.Length

                    'REGLA DE NEGOCIO
                    ' Se limitan a 6 dias
                    If Mid(oPeriodo.Categoria, 1, 1) = "S" And nIncapacidades > 6 Then
                        nIncapacidades = 6
                    End If

                    'REGLA DE NEGOCIO: No importa que tanto haga la incapacidad
                    ' un personal de categoria Q, con factor de confianza, maximo 15 dias
                    If Mid(oPeriodo.Categoria, 1, 1) = "Q" And oTrabajador.CategoriaFactor = "C" _
                       And (gPARAMS02.PagoConfianza = True) _
                       And nIncapacidades > 15 Then
                        nIncapacidades = 15
                    End If

                    ' Both Cap1 and Total receive the capped count, mirroring the other absence
                    ' counters.
                    osCONCEPTOS.Item("DIASM").Cap1 = nIncapacidades
                    osCONCEPTOS.Item("DIASM").Total = nIncapacidades
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function

#End Region


End Class

End Namespace
