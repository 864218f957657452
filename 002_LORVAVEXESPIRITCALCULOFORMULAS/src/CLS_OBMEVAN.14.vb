' Payroll formula routines that fill in concept items for one worker and one period. Each routine
' takes the worker, the period and the concept collection, looks up items by their code key, and
' writes results into those items' Cap1 and Total. The routines return no value; their results
' exist only as these side effects. Most of them copy a captured amount into Total. The others
' compute a value: an amount for hours not worked from the daily salary, an overdraft amount
' fetched per worker and period, a cash-pay rounding that moves the fraction from TOTA into DEDU,
' and day counts taken by filtering the in-memory tables in MOD_TABLAS over a date window chosen
' by gPARAMS02. Each routine catches its own exceptions and shows them in a message box prefixed
' with its name, so one failing formula does not stop the caller.
Imports System.Windows.Forms

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Uses the same pattern as most routines below. If the user captured a value for the item
    ''' ("Capturado"), Cap1 becomes its Total. The worker and period arguments are accepted but not
    ''' read.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' A non-captured item is not reset. Its Total keeps whatever value it already held
                ' before this call.
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            ' The routine's name is put before the exception text so the user can tell which
            ' formula failed. An exception from any step, including the item lookup, ends up here,
            ' and the function then returns Nothing.
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The inner With mTRABAJADOR makes a leading dot refer to the worker, so the concept item is
    ''' named in full. Item "77" is also written by d_77_HrsNoLaboradas_, so whichever of the two
    ''' runs last sets its Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the same key "69" with the same rule as d_69_DESCUENTO_TIENDA_, so running both gives
    ''' the same result as running either one.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shares key "73" and the copy rule with d_73_CUOTA_REPOSICION_EQ_.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the copy routines, this one clears Total first. A non-captured item therefore ends at
    ''' 0 rather than keeping an earlier value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is taken as a number of hours, priced at one eighth of the daily
                        ' salary. For example, SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                        If Not mCONCEPTOS.Item("77").Cap1 = 0 Then mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        ' A non-zero Cap2 is a direct amount and overrides the hour-based value
                        ' because it is applied second. For example, Cap1 3 and Cap2 200 give
                        ' Total 200. If both Cap1 and Cap2 are 0, Total stays 0.
                        If Not mCONCEPTOS.Item("77").Cap2 = 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses key "91", separate from the "90" item filled by the routine above, even though the two
    ''' names end alike.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' This is not gated by Capturado. Cap1 is replaced on every call by the
                        ' amount CLS_CONCEPTO.GetSobreGiro returns for the trimmed worker key, the
                        ' period's current sequence and the period key, so any manually captured
                        ' value is overwritten. Total then mirrors that Cap1.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Only workers whose pay type is cash are rounded. The comparison trims the value
                ' and ignores letter case, so " efectivo " also matches. For every other pay type,
                ' TOTA, REDO and DEDU are left untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim lINT As Double
                    Dim lTotal As Double
                    Dim lREDO As Double
                    ' Reads TOTA and DEDU as they stand, so it depends on those items having been
                    ' totalled before this routine runs.
                    lINT = .Item("TOTA").Total
                    ' Math.Round without a MidpointRounding argument rounds halves to the nearest
                    ' even number. For example, 10.5 becomes 10 and 11.5 becomes 12.
                    lTotal = Math.Round(lINT, 0)
                    ' The rounding difference is original minus rounded. For example, TOTA 1234.56
                    ' gives lTotal 1235 and REDO -0.44, while TOTA 1234.40 gives 1234 and REDO
                    ' 0.40. Rounding REDO to 2 decimals drops floating-point noise from the
                    ' subtraction.
                    lREDO = .Item("TOTA").Total - lTotal
                    lREDO = Math.Round(lREDO, 2)
                    ' The order here is needed: REDO is stored before DEDU reads it on the next
                    ' lines. TOTA falls by exactly the amount that DEDU rises.
                    .Item("REDO").Total = lREDO
                    .Item("TOTA").Total = lTotal
                    ' A second call on the same data sees a whole-number TOTA, so REDO becomes 0
                    ' and DEDU is not changed again.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The innermost With decides what a leading dot means, so .Item here is the concept
    ''' collection. The worker and period blocks have no effect.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Counts unjustified absence days for the worker within the period's absence window, unless
    ''' the value was captured by hand.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lRows() As DataRow
                        Dim lTOTAL As Integer = 0
                        Dim lFROM As String
                        ' A captured value always wins, and the absence table is not consulted.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' Automatic counting happens only when PagoVigencia is exactly "NO".
                            ' For any other value, a non-captured item keeps its previous Cap1 and
                            ' Total.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim lFROMCorteAusentismo As Date
                                Dim lTOCorteAusentismo As Date
                                ' With "A", the period's cut-off dates bound the window. Any other
                                ' value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    lFROMCorteAusentismo = mPERIODO.FechaCorteInicial
                                    lTOCorteAusentismo = mPERIODO.FechaCorteFinal
                                Else
                                    lFROMCorteAusentismo = mPERIODO.FechaInicial
                                    lTOCorteAusentismo = mPERIODO.FechaFinal
                                End If
                                ' If the worker's last movement falls inside the window, counting
                                ' starts from that date. For example, with a window of the 1st to
                                ' the 15th and a last movement on the 10th, only days from the
                                ' 10th to the 15th are counted. A movement outside the window
                                ' leaves the window unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= lFROMCorteAusentismo And mTRABAJADOR.FechaUltimoMov <= lTOCorteAusentismo Then
                                    lFROMCorteAusentismo = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Single quotes in the worker key are doubled so the key cannot
                                ' break the DataTable.Select expression. Dates are written as
                                ' day/month/year text, and only rows of type 'F' are matched.
                                lFROM = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFROMCorteAusentismo, "dd/MM/yyyy") & "' and fha194<='" & Format(lTOCorteAusentismo, "dd/MM/yyyy") & "') and (tipo ='F')"
                                lRows = MOD_TABLAS.gdtFALTAS.Select(lFROM)
                                ' Each matching row counts as one day, so duplicate rows for the
                                ' same date are counted separately.
                                lTOTAL = lRows.Length
                                ' Weekly periods are capped at 6 days. For example, 7 matching
                                ' rows give 6, while non-weekly periods are not capped.
                                If mPERIODO.Categoria.Trim = "SEMANAL" And lTOTAL > 6 Then lTOTAL = 6
                                ' The count is written to Cap1 as well as Total, so later readers
                                ' of Cap1 see the computed number.
                                mCONCEPTOS.Item("DIASF").Cap1 = lTOTAL
                                mCONCEPTOS.Item("DIASF").Total = lTOTAL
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
    ''' Counts paternity-leave days the same way as c_DIASF_DiasFaltaInjustificada, with two
    ''' differences: it is not gated by PagoVigencia, and there is no weekly cap. It reads rows of
    ''' type 'PP' from gdtAUSENTISMOSc.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lRows() As DataRow
                        Dim lTOTAL As Integer = 0
                        Dim lFROM As String
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim lFROMCorteAusentismo As Date
                            Dim lTOCorteAusentismo As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFROMCorteAusentismo = mPERIODO.FechaCorteInicial
                                lTOCorteAusentismo = mPERIODO.FechaCorteFinal
                            Else
                                lFROMCorteAusentismo = mPERIODO.FechaInicial
                                lTOCorteAusentismo = mPERIODO.FechaFinal
                            End If
                            ' Moves the window start to the last movement date when that date is
                            ' inside the window, as in the unjustified-absence count.
                            If mTRABAJADOR.FechaUltimoMov >= lFROMCorteAusentismo And mTRABAJADOR.FechaUltimoMov <= lTOCorteAusentismo Then
                                lFROMCorteAusentismo = mTRABAJADOR.FechaUltimoMov
                            End If
                            lFROM = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFROMCorteAusentismo, "dd/MM/yyyy") & "' and fha194<='" & Format(lTOCorteAusentismo, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            lRows = MOD_TABLAS.gdtAUSENTISMOSc.Select(lFROM)
                            ' The number of matching rows becomes both Cap1 and Total. For
                            ' example, 3 matching rows give 3, and no rows give 0.
                            lTOTAL = lRows.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = lTOTAL
                            mCONCEPTOS.Item("DPXP").Total = lTOTAL
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts general-illness incapacity days. It follows the same captured-first rule and
    ''' PagoVigencia gate as the absence count, but reads gdtINCAPACIDADES, which uses different
    ''' column names.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lRows() As DataRow
                        Dim lTOTAL As Integer = 0
                        Dim lFROM As String
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim lFROMCorteAusentismo As Date
                                Dim lTOCorteAusentismo As Date
                                ' The window is chosen by TipoCorteIncapacidades, a setting
                                ' separate from the one used for absences, so the two counts can
                                ' use different date ranges.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    lFROMCorteAusentismo = mPERIODO.FechaCorteInicial
                                    lTOCorteAusentismo = mPERIODO.FechaCorteFinal
                                Else
                                    lFROMCorteAusentismo = mPERIODO.FechaInicial
                                    lTOCorteAusentismo = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= lFROMCorteAusentismo And mTRABAJADOR.FechaUltimoMov <= lTOCorteAusentismo Then
                                    lFROMCorteAusentismo = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Matches only rows with tipo 'I' and clasificacion 'E' for the
                                ' worker within the window, with quotes in the key doubled as in
                                ' the other filters.
                                lFROM = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(lFROMCorteAusentismo, "dd/MM/yyyy") & "' and FECHA<='" & Format(lTOCorteAusentismo, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                lRows = MOD_TABLAS.gdtINCAPACIDADES.Select(lFROM)
                                ' No cap is applied here, so a weekly period can count more than 6
                                ' days. For example, 8 matching rows give 8.
                                lTOTAL = lRows.Length
                                mCONCEPTOS.Item("DINCAP").Cap1 = lTOTAL
                                mCONCEPTOS.Item("DINCAP").Total = lTOTAL
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
End Class
