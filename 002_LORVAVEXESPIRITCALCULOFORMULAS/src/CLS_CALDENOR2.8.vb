' Computes concept totals for one worker and one period, and writes each result into the concept
' collection under that concept's code. Most methods copy the amount captured by hand (Cap1) into
' Total when the concept is flagged Capturado. Others work the total out: an hourly amount from
' the daily salary, an overdraft fetched through CLS_CONCEPTO, a cash-rounding step that moves
' cents from TOTA into REDO and DEDU, and day counts taken from the in-memory absence and
' incapacity tables in MOD_TABLAS for a date window. None of the methods returns a value, so each
' one returns Nothing. Errors are caught inside each method, shown in a message box and not
' rethrown. d_REDO_REDONDEO_ reads TOTA and DEDU, so it only gives a meaningful result after those
' totals have been filled in.
Imports LORVAVEX.ESPIRIT
Imports MINETRA.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_RECURSOS
Imports System.Data.SqlClient
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CALDENOR2

Partial Public Class CLS_CALDENOR2
    Implements I_FORMULARIO

#Region " CARGA DE FORMULAS "

    ''' <summary>
    ''' Pattern shared by the plain captured deductions below: if concept 78 is flagged Capturado,
    ''' its Total becomes the first captured value Cap1. Otherwise Total is left exactly as it was,
    ''' so any earlier value stays. Any exception raised while reading or writing the concept is
    ''' shown in a message box and swallowed.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Same captured-copy rule as concept 78, applied to concept 78A.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Same captured-copy rule, applied to concept 80. Total is only touched when the concept is
    ''' flagged Capturado.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_81_MULTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Same captured-copy rule, applied to concept 83.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_84_DUPLICADO_GAFETE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_84A_LITE_SUPPORT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Same captured-copy rule, applied to concept 69.
    ''' </summary>
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Total can come from two captured inputs. Cap1 is a number of hours priced at one eighth of
    ''' the daily salary. Cap2 is a direct amount that replaces the hour-based result.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Reset first, so that a concept that is not captured, or whose inputs are both
                ' zero, ends with Total 0 rather than a value left over from a previous run.
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    If .Item("77").Cap1 <> 0 Then
                        ' The hourly rate is SueldoDiario / 8. For example, SueldoDiario 400 and
                        ' Cap1 3 give 50 * 3 = 150.
                        .Item("77").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("77").Cap1
                    End If
                    ' This check runs after the hour calculation, so a nonzero Cap2 always wins.
                    ' For example, Cap1 3 and Cap2 200 give a Total of 200, not 150.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule, applied to concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_87_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Same captured-copy rule, applied to concept 90.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Unlike the captured concepts, this one ignores Capturado and always overwrites both Cap1 and
    ''' Total with the overdraft that CLS_CONCEPTO.GetSobreGiro returns.
    ''' </summary>
    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim dblSobreGiro As Double = 0

                        ' Inside the innermost With, .SecuenciaActual and .Clave resolve to
                        ' mPERIODO, so the period's current sequence and the period key are
                        ' passed. The worker key is qualified explicitly and trimmed.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim(), .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only when the worker's TipoPago, trimmed and upper-cased, equals EFECTIVO. For any
    ''' other payment type, TOTA, REDO and DEDU are left unchanged.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    ' Math.Round with 0 digits uses round-half-to-even. So 1234.56 becomes 1235,
                    ' 1234.40 becomes 1234, and an exact 1234.5 becomes 1234.
                    Dim mdblTOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' REDO is the difference between the original total and the rounded one. For
                    ' 1234.56 it is -0.44, meaning TOTA went up. For 1234.40 it is 0.40, meaning
                    ' TOTA went down.
                    Dim mdblREDO As Double = .Item("TOTA").Total - mdblTOTA
                    ' Rounding to two decimals removes floating-point residue left by the
                    ' subtraction, so REDO holds an exact amount in cents.
                    mdblREDO = Math.Round(mdblREDO, 2)
                    .Item("REDO").Total = mdblREDO
                    .Item("TOTA").Total = mdblTOTA

                    ' The cents taken from TOTA are added to DEDU. For example, 1234.40 adds 0.40
                    ' to the deductions. A negative REDO, as with 1234.56, lowers DEDU by 0.44
                    ' instead.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured copy for concept DAGU. The outer With blocks on the worker and the period are not
    ''' used, because the dot references resolve to mCONCEPTOS, the innermost With.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Captured copy for concept DPTU, with the same unused outer With blocks as DAGU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Passes its arguments, including the extra annual collection mANUALES, to the same-named
    ''' routine in MOD_FUNCIONES. Whatever that routine returns is discarded, and this method
    ''' returns Nothing.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        MOD_FUNCIONES.c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    ''' <summary>
    ''' Same delegation as the IMSS provision, here to MOD_FUNCIONES.c_PINFP_PROVISION_INFONAVIT_G_.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        MOD_FUNCIONES.c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    ''' <summary>
    ''' Same delegation, here to MOD_FUNCIONES.c_SAR_PROVISION_SAR_G_.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_G_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        MOD_FUNCIONES.c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    ''' <summary>
    ''' A captured value always wins. Otherwise the day count is derived only when
    ''' gPARAMS02.PagoVigencia is exactly "NO". If the concept is not captured and PagoVigencia is
    ''' anything else, DIASF keeps whatever Cap1 and Total it already had.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim intDIASF As Integer = 0

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim strSQL As String
                                Dim drwF() As DataRow
                                Dim dtmFechaInicial As DateTime
                                Dim dtmFechaFinal As DateTime

                                ' A TipoCorteAusentismo of "A" counts absences within the period's
                                ' cut-off dates. Any other value uses the period's own start and
                                ' end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dtmFechaInicial = mPERIODO.FechaCorteInicial
                                    dtmFechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    dtmFechaInicial = mPERIODO.FechaInicial
                                    dtmFechaFinal = mPERIODO.FechaFinal
                                End If

                                ' If the worker's last movement date falls inside the window,
                                ' counting starts on that date. For example, with a window from
                                ' the 1st to the 15th and a movement on the 8th, only rows from
                                ' the 8th to the 15th count.
                                If mTRABAJADOR.FechaUltimoMov >= dtmFechaInicial And mTRABAJADOR.FechaUltimoMov <= dtmFechaFinal Then
                                    dtmFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Builds a DataTable.Select filter on the worker key, the date
                                ' window and tipo 'F'. Apostrophes in the key are doubled so they
                                ' do not end the quoted literal. The dates are written into the
                                ' expression in dd/MM/yyyy form.
                                strSQL = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(dtmFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dtmFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"

                                drwF = MOD_TABLAS.gdtFALTAS.Select(strSQL)
                                ' Each matching row counts as one day, so the result is the number
                                ' of absence rows in the window. It is written to both Cap1 and
                                ' Total.
                                intDIASF = drwF.Length
                                ' Workers whose ClaveTipoNomina trims to "1" are capped at 6 days.
                                ' For example, 8 matching rows give 6, while 5 rows stay 5.
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And intDIASF > 6 Then
                                    intDIASF = 6
                                End If
                                mCONCEPTOS.Item("DIASF").Cap1 = intDIASF
                                mCONCEPTOS.Item("DIASF").Total = intDIASF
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
    ''' Counts paternity-leave days. Unlike the absence and incapacity counts, it has no
    ''' PagoVigencia check, so whenever the concept is not captured the count is always recalculated
    ''' from the absence table.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim intDPXP As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim strSQL As String
                            Dim drwPP() As DataRow
                            Dim dtmFechaInicial As DateTime
                            Dim dtmFechaFinal As DateTime

                            ' The window is chosen by the same absence cut-off parameter used for
                            ' DIASF, so both counts cover the same dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dtmFechaInicial = mPERIODO.FechaCorteInicial
                                dtmFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                dtmFechaInicial = mPERIODO.FechaInicial
                                dtmFechaFinal = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= dtmFechaInicial And mTRABAJADOR.FechaUltimoMov <= dtmFechaFinal Then
                                dtmFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If


                            strSQL = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(dtmFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dtmFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"

                            ' Rows of tipo 'PP' in gdtAUSENTISMOSc are counted one per day. There
                            ' is no upper cap, unlike the other day counts in this class.
                            drwPP = MOD_TABLAS.gdtAUSENTISMOSc.Select(strSQL)
                            intDPXP = drwPP.Length

                            mCONCEPTOS.Item("DPXP").Cap1 = intDPXP
                            mCONCEPTOS.Item("DPXP").Total = intDPXP

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity days. It follows the same captured-or-derived flow as
    ''' DIASF, including the PagoVigencia = "NO" condition, but reads gdtINCAPACIDADES and filters
    ''' on tipo 'I' with clasificacion 'E'.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim intDINCAP As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim strSQL As String
                                Dim drwI() As DataRow
                                Dim dtmFechaInicial As DateTime
                                Dim dtmFechaFinal As DateTime

                                ' The window is chosen by TipoCorteIncapacidades, a separate
                                ' parameter from the absence cut-off, so incapacities and absences
                                ' may be counted over different dates.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    dtmFechaInicial = mPERIODO.FechaCorteInicial
                                    dtmFechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    dtmFechaInicial = mPERIODO.FechaInicial
                                    dtmFechaFinal = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= dtmFechaInicial And mTRABAJADOR.FechaUltimoMov <= dtmFechaFinal Then
                                    dtmFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' This table's column names differ from the absence table's:
                                ' CLAVE_TRABAJADOR and FECHA take the place of cve146 and fha194.
                                strSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(dtmFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtmFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                                drwI = MOD_TABLAS.gdtINCAPACIDADES.Select(strSQL)
                                intDINCAP = drwI.Length
                                ' A period whose Categoria starts with "S" caps the count at 6.
                                ' For example, 9 rows give 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And intDINCAP > 6 Then intDINCAP = 6
                                ' A period starting with "Q" caps the count at 15, but only when
                                ' the worker's CategoriaFactor is "C" and PagoConfianza is set.
                                ' For example, 17 rows give 15 in that case, and stay 17 if any of
                                ' those conditions fails.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And intDINCAP > 15 Then intDINCAP = 15
                                mCONCEPTOS.Item("DINCAP").Cap1 = intDINCAP
                                mCONCEPTOS.Item("DINCAP").Total = intDINCAP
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
    ''' Counts maternity incapacity days. It is identical to the general-illness count, including
    ''' the window choice and the 6 and 15 caps, except that it filters on clasificacion 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim intDIASM As Integer = 0

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim strSQL As String
                                Dim drwI() As DataRow
                                Dim dtmFechaInicial As DateTime
                                Dim dtmFechaFinal As DateTime

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    dtmFechaInicial = mPERIODO.FechaCorteInicial
                                    dtmFechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    dtmFechaInicial = mPERIODO.FechaInicial
                                    dtmFechaFinal = mPERIODO.FechaFinal
                                End If

                                ' The worker's last movement date moves the start of the window
                                ' forward here as well, so incapacity days before that movement
                                ' are not counted.
                                If mTRABAJADOR.FechaUltimoMov >= dtmFechaInicial And mTRABAJADOR.FechaUltimoMov <= dtmFechaFinal Then
                                    dtmFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                strSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(dtmFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtmFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

                                drwI = MOD_TABLAS.gdtINCAPACIDADES.Select(strSQL)
                                intDIASM = drwI.Length
                                ' Same caps as the general-illness count: at most 6 days for "S"
                                ' periods, and at most 15 for "Q" periods when the worker's factor
                                ' is "C" and PagoConfianza is set.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And intDIASM > 6 Then intDIASM = 6
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And intDIASM > 15 Then intDIASM = 15
                                mCONCEPTOS.Item("DIASM").Cap1 = intDIASM
                                mCONCEPTOS.Item("DIASM").Total = intDIASM
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
#End Region
End Class
