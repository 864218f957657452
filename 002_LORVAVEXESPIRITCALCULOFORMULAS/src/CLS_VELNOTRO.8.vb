' Payroll calculation routines for one worker and one period. Each method reads and writes items
' of the concept collection, looked up by their code string, and mostly sets an item's Total. Most
' deductions copy the captured amount Cap1 into Total when the item is flagged Capturado. The
' others derive Total from the daily salary, from CLS_CONCEPTO.GetSobreGiro, from rounding the net
' pay held in TOTA or CHEQ, or from counting rows in global absence tables within a date window.
' Every method catches its own exceptions and shows them in a message box without rethrowing, so
' one failing concept does not stop the caller's sequence.
Imports System.Windows.Forms

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

#Region "Conceptos"
    ''' <summary>
    ''' When "70" is Capturado, its Total becomes Cap1. When it is not, Total keeps whatever value
    ''' it held before the call. Any exception raised while reading or writing the item is reported
    ''' by message box and swallowed.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture rule for "71D": a captured Cap1 becomes the Total, and an uncaptured item is
    ''' left as it was.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies captured Cap1 into the Total of item "72". Nothing is written when the item is not
    ''' Capturado.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies captured Cap1 into the Total of "73". d_73_CuotaEMME_ writes the same item by the
    ''' same rule, so either method yields the same Total for a given Cap1.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture rule for "74": Total becomes Cap1 only when the amount was captured.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture rule for "75": Total becomes Cap1 only when Capturado is set.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies captured Cap1 into the Total of "77". d_77_HrsNoLaboradas_ writes the same item with
    ''' a different rule. If both are invoked on one collection, the later call's Total stands.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("77").Capturado Then
                        .Item("77").Total = .Item("77").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture rule for "78": a captured Cap1 becomes Total, and otherwise Total is left untouched.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture rule for "78A": the captured amount is taken as the Total unchanged.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture rule for "79": Total becomes Cap1 when captured.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture rule for "80": Total becomes Cap1 when captured, and stays as it was otherwise.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Capture rule for "81": a captured Cap1 is copied to Total.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture rule for "82": a captured Cap1 is copied to Total.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture rule for "83": a captured Cap1 is copied to Total.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Capture rule for "84": a captured Cap1 is copied to Total.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture rule for "84A": a captured Cap1 is copied to Total.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture rule for "69": a captured Cap1 is copied to Total.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Second writer of item "73", using the same capture-copy rule as d_73_CUOTA_REPOSICION_EQ_.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Unlike the plain capture routines, this one first resets Total of "77" to 0, so an
    ''' uncaptured item always ends at 0. Cap1 is read as hours and priced at one eighth of the
    ''' daily salary per hour. For example, with SueldoDiario 400 and Cap1 3, Total is 50 × 3 = 150.
    ''' A non-zero Cap2 is taken as a direct amount and overrides the hours result, because it is
    ''' assigned afterwards.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("77").Total = 0
                    If .Item("77").Capturado Then
                        If .Item("77").Cap1 <> 0 Then
                            .Item("77").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("77").Cap1
                        End If
                        ' Checked after Cap1, so when both are non-zero, Cap2 wins.
                        If .Item("77").Cap2 <> 0 Then
                            .Item("77").Total = .Item("77").Cap2
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture rule for "85": a captured Cap1 becomes Total.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Capture rule for "86": a captured Cap1 becomes Total.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture rule for "87": a captured Cap1 becomes Total.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture rule for "90": a captured Cap1 becomes Total.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Capture rule for "91": a captured Cap1 becomes Total.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Ignores Capturado. Cap1 of "99" is always replaced by the value GetSobreGiro returns for the
    ''' trimmed worker key, the period's current sequence and the period key, and Total then mirrors
    ''' it. A Nothing worker key makes Trim throw, and the message box reports it.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim(), mPERIODO.SecuenciaActual, mPERIODO.Clave)
                    .Item("99").Total = .Item("99").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Carries the fractional part of net pay, plus the previous adjustment AJUSTE_anterior, into
    ''' the AJUS concept, leaving whole units in the pay total. The pay total is TOTA for cash
    ''' workers and CHEQ for everyone else. It reads TOTA or CHEQ, so those must already hold their
    ''' final amounts, and it adds AJUS into DEDU.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Holds the whole part of pay plus the prior adjustment. A sum outside Integer range
        ' throws before any Total is written, leaving all items unchanged.
        Dim kRedondeo As Integer

        Try
            With mCONCEPTOS
                ' Trimmed and upper-cased, so any casing or padding of "EFECTIVO" selects cash.
                ' Every other value, including an empty string, takes the CHEQ branch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate drops the fraction toward zero. For example, TOTA 1234.75
                    ' with AJUSTE_anterior 0.40 sums to 1235.15, so kRedondeo is 1235. A sum of
                    ' −10.30 gives −10.
                    kRedondeo = Decimal.Truncate((.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    ' The remainder after truncation. In the example, 1235.15 − 1235 = 0.15
                    ' becomes the AJUS Total.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - kRedondeo
                    ' TOTA is now the whole amount 1235, and the 0.15 moves into deductions.
                    .Item("TOTA").Total = kRedondeo
                    ' Adding AJUS to DEDU keeps the withheld fraction accounted for in the
                    ' deductions total. A negative remainder lowers DEDU.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' Same truncation applied to CHEQ for non-cash workers. For example, CHEQ
                    ' 980.60 with AJUSTE_anterior 0.55 gives 981.15, so kRedondeo is 981 and AJUS
                    ' is 0.15.
                    kRedondeo = Decimal.Truncate((.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - kRedondeo
                    .Item("CHEQ").Total = kRedondeo
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the cash pay total TOTA to whole units and records the difference as REDO. Non-cash
    ''' workers are skipped entirely, so their REDO is not written. If d_AJUS_AJUSTES_ has already
    ''' run for a cash worker, TOTA is whole and REDO comes out 0.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim kRedon As Double
                    ' Math.Round with 0 digits uses the default to-even midpoint rule. So 1234.60
                    ' becomes 1235, 1234.50 becomes 1234, and 1235.50 becomes 1236.
                    kRedon = Math.Round(.Item("TOTA").Total, 0)
                    Dim kACalcular As Double
                    ' The difference can be negative. For example, 1234.60 − 1235 = −0.40, which
                    ' lowers DEDU when it is added below. For 1234.50 the difference is +0.50.
                    kACalcular = .Item("TOTA").Total - kRedon
                    ' Rounded to two places so floating-point noise in the subtraction does not
                    ' reach the REDO total.
                    kACalcular = Math.Round(kACalcular, 2)
                    .Item("REDO").Total = kACalcular
                    .Item("TOTA").Total = kRedon
                    ' DEDU absorbs the rounding difference just as AJUS does in d_AJUS_AJUSTES_.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region
#Region "Ausentismos"

    ''' <summary>
    ''' Counts unjustified absence days for the worker and stores the count in both Cap1 and Total
    ''' of "DIASF". A captured value takes precedence and is copied to Total without counting. When
    ''' PagoVigencia is anything but "NO", an uncaptured item is not written at all.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim kFechaIniPer As Date
        Dim kFechaFinPer As Date
        Dim kDiasFalta(0) As Integer
        Dim kFILTER As String
        Dim kROWS_FALTAS() As DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        kDiasFalta(0) = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' The count only runs under this setting. Otherwise DIASF keeps
                            ' whatever Cap1 and Total it already had.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' "A" selects the period's cut dates as the counting window. Any
                                ' other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    kFechaIniPer = .FechaCorteInicial
                                    kFechaFinPer = .FechaCorteFinal
                                Else
                                    kFechaIniPer = .FechaInicial
                                    kFechaFinPer = .FechaFinal
                                End If
                                ' When the worker's last movement falls inside the window,
                                ' counting starts at that date. Absences recorded earlier in the
                                ' period are then excluded. A movement outside the window leaves
                                ' the start unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= kFechaIniPer And _
                                   mTRABAJADOR.FechaUltimoMov <= kFechaFinPer Then
                                    kFechaIniPer = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' A DataTable filter expression: apostrophes in the worker key are
                                ' doubled so they stay inside the quoted literal. Dates are
                                ' wrapped in # as the expression syntax requires, and both bounds
                                ' are inclusive. Only rows of type 'F' match.
                                kFILTER = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" & _
                                   " and (fha194>=#" & Format(kFechaIniPer, "MM/dd/yyyy") & _
                                    "# and fha194<=#" & Format(kFechaFinPer, "MM/dd/yyyy") & "#) and (tipo ='F')"

                                kROWS_FALTAS = gdtFALTAS.Select(kFILTER)
                                ' Each matching row counts as one day, so duplicate rows for the
                                ' same date are counted twice.
                                kDiasFalta(0) = kROWS_FALTAS.Length
                                ' Workers whose payroll type key is "1" are capped at 6 days. For
                                ' example, 8 matching rows give 6, while other payroll types keep
                                ' 8.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And kDiasFalta(0) > 6 Then
                                    kDiasFalta(0) = 6
                                End If


                                ' Cap1 is filled as well as Total, so later reads of Cap1 see the
                                ' computed count.
                                mCONCEPTOS.Item("DIASF").Cap1 = kDiasFalta(0)
                                mCONCEPTOS.Item("DIASF").Total = kDiasFalta(0)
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
    ''' Counts paternity-leave days into "DPXP" the same way DIASF counts absences. Unlike DIASF,
    ''' there is no PagoVigencia check, so an uncaptured item is always recomputed. There is also no
    ''' 6-day cap. Rows come from gdtAUSENTISMOSc with tipo 'PP'.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim kFechaIniPer As Date
        Dim kFechaFinPer As Date
        Dim kDiasFalta(0) As Integer
        Dim kFILTER As String
        Dim kROWS_FALTAS() As DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        kDiasFalta(0) = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' Uses the same TipoCorteAusentismo setting as DIASF, so both concepts
                            ' count over the same window.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                kFechaIniPer = .FechaCorteInicial
                                kFechaFinPer = .FechaCorteFinal
                            Else
                                kFechaIniPer = .FechaInicial
                                kFechaFinPer = .FechaFinal
                            End If
                            ' A last movement inside the window moves the start date forward, as
                            ' in DIASF.
                            If mTRABAJADOR.FechaUltimoMov >= kFechaIniPer And _
                               mTRABAJADOR.FechaUltimoMov <= kFechaFinPer Then
                                kFechaIniPer = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Same quoting and inclusive # date bounds as the DIASF filter, but it
                            ' selects type 'PP' rows from a different table.
                            kFILTER = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" & _
                               " and (fha194>=#" & Format(kFechaIniPer, "MM/dd/yyyy") & _
                                "# and fha194<=#" & Format(kFechaFinPer, "MM/dd/yyyy") & "#) and (tipo ='PP')"

                            kROWS_FALTAS = gdtAUSENTISMOSc.Select(kFILTER)

                            kDiasFalta(0) = kROWS_FALTAS.Length

                            mCONCEPTOS.Item("DPXP").Cap1 = kDiasFalta(0)
                            mCONCEPTOS.Item("DPXP").Total = kDiasFalta(0)

                        End If
                    End With

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts disability days into "DINCAP" from gdtINCAPACIDADES, matching only rows of type 'I'
    ''' with classification 'E'. A captured value wins. The count runs only when PagoVigencia is
    ''' "NO", and the window comes from TipoCorteIncapacidades rather than the absence setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim kFechaIniPer As Date
        Dim kFechaFinPer As Date
        Dim kDiasIncap(0) As Integer
        Dim kFILTER As String
        Dim kROWS_INCAPACIDADES() As DataRow
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        kDiasIncap(0) = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Its own cut setting: "A" uses the cut dates, and any other value
                                ' uses the period dates. This means incapacities and absences can
                                ' be counted over different windows.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    kFechaIniPer = .FechaCorteInicial
                                    kFechaFinPer = .FechaCorteFinal
                                Else
                                    kFechaIniPer = .FechaInicial
                                    kFechaFinPer = .FechaFinal
                                End If
                                ' Counting starts at the worker's last movement when that date
                                ' lies inside the window.
                                If mTRABAJADOR.FechaUltimoMov >= kFechaIniPer And _
                                   mTRABAJADOR.FechaUltimoMov <= kFechaFinPer Then
                                    kFechaIniPer = mTRABAJADOR.FechaUltimoMov
                                End If


                                ' This table uses CLAVE_TRABAJADOR and FECHA rather than cve146
                                ' and fha194. Both date bounds are inclusive, and the key's
                                ' apostrophes are doubled for the expression syntax.
                                kFILTER = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" & _
                                           " and (FECHA>=#" & Format(kFechaIniPer, "MM/dd/yyyy") & _
                                           "# and FECHA<=#" & Format(kFechaFinPer, "MM/dd/yyyy") & _
                                           "#) and (tipo ='I') and (clasificacion = 'E')"

                                kROWS_INCAPACIDADES = gdtINCAPACIDADES.Select(kFILTER)

                                ' One row per day. With no matching rows, both Cap1 and Total
                                ' become 0.
                                kDiasIncap(0) = kROWS_INCAPACIDADES.Length

                                mCONCEPTOS.Item("DINCAP").Cap1 = kDiasIncap(0)
                                mCONCEPTOS.Item("DINCAP").Total = kDiasIncap(0)
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

#End Region
End Class
