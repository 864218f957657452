' Computes payroll deduction and discount concepts for a single worker and period. Every function
' reads and writes `Total` (and sometimes `Cap1`) on entries of the shared `mCONCEPTOS`
' collection, looked up by string keys. Results go back only by changing that collection, so the
' functions return nothing useful. Most concepts copy a captured amount. Concept 66 spreads a
' bimonthly policy amount across periods, 77 has wage-based rules, and 99 is fetched from
' `CLS_CONCEPTO.GetSobreGiro`. The last two functions take the fractional cents off the net pay,
' into AJUS or REDO, and add them to DEDU, so their results depend on TOTA, CHEQ and DEDU already
' being computed.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

    ' Claves de Formulas Cristal \\
    ' 66 - Seguro de Vivienda
    ' 67 - Habitacion
    ' 68 - Responsabilidades
    ' 68A - Descuento Dentista
    ' 69 - Descuento Tienda 
    ' 70 - Seguro de Automovil 
    ' 73 - Reposicion e Part. 
    ' 74 - Uniformes 
    ' 75 - Descuentos de Comedor 
    ' 77 - Cuota Sindical  
    ' 78 - Estacionamiento 
    ' 78A - Pago Boletos de Avion 
    ' 79 - Aguinaldo del Sindicato 
    ' 80 - Ayuda Pro Familiar 
    ' 81 - Multas a Sindicatos 
    ' Gastos Medicos Menores
    ' Gastos Medicos Mayores    
    ' 90 - Anticipo Funcionarios  
    ' 91 - Anticipo Empleados
    ' 99 - SobreGiros   
    '
    ' Descuentos 
    ' 69 - Notas de Consumo 

    '******************* DEDUCCIONES.... *****************

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Concept 66 is charged only when concept 56 has a nonzero Total. When 66 is not captured,
        ' it is spread evenly over the periods of a bimester and topped up at the bimester's last
        ' period. The policy amount comes from the global `gPARAMS02`, and the running total comes
        ' from the annual collection `mANUALES`.
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES

                            ' If concept 56 is zero, every branch below is skipped and 66 is
                            ' forced to zero, even when an amount was captured for it.
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                ' A captured amount takes priority over the automatic calculation.
                                ' The first nonzero of Cap1, Cap2 and Cap3 wins, in that order.
                                If mCONCEPTOS.Item("66").Capturado = True Then
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                    ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        ' This is reached only when Cap1, Cap2 and Cap3 are all
                                        ' zero, so Total ends up zero.
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                Else
                                    ' Once the bimonthly accumulation reaches the policy amount,
                                    ' nothing more is charged for this bimester.
                                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        If mPERIODO.IsBimestreFin = True Then
                                            ' At the bimester's last period, charge exactly what
                                            ' is still owed. For example, with a policy of 300 and
                                            ' 150 accumulated because a period was missed, this
                                            ' charges 150 rather than the usual share.
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        Else
                                            ' In a period that is not the last of the bimester,
                                            ' charge an even share without checking the remainder.
                                            ' For example, a policy of 300 with 4 periods per
                                            ' bimester gives 75.
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                        End If
                                    Else
                                        mCONCEPTOS.Item("66").Total = 0
                                    End If
                                End If
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            ' Any exception (for example from a lookup or a numeric conversion) is shown in a
            ' message box prefixed with the function name and then swallowed. The payroll run
            ' continues with whatever Totals were already set. Every function in this class
            ' handles errors the same way.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " + ex.Message)
        End Try

    End Function

    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 67 follows the pattern used by most functions here. When an amount was captured,
        ' Total becomes Cap1. Otherwise Total is left untouched and keeps whatever value it had
        ' before this call, rather than being reset to zero.
        Try

            With mCONCEPTOS
                If .Item("67").Capturado = True Then
                    mCONCEPTOS.Item("67").Total = mCONCEPTOS.Item("67").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " + ex.Message)
        End Try

    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 68 is copied from Cap1 only when captured. Cap2 and Cap3 are ignored
                ' here, unlike concept 66.
                If .Item("68").Capturado = True Then
                    mCONCEPTOS.Item("68").Total = mCONCEPTOS.Item("68").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " + ex.Message)
        End Try

    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Key "68A" is a separate entry from "68", so both can carry amounts in the same
                ' period.
                If .Item("68A").Capturado = True Then
                    mCONCEPTOS.Item("68A").Total = mCONCEPTOS.Item("68A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " + ex.Message)
        End Try

    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Key "69" is also written by `d_69_NotasConsumo_` with the same rule. If both
                ' run, the value comes from whichever is called last.
                If .Item("69").Capturado = True Then
                    mCONCEPTOS.Item("69").Total = mCONCEPTOS.Item("69").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " + ex.Message)
        End Try

    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado = True Then
                    mCONCEPTOS.Item("70").Total = mCONCEPTOS.Item("70").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " + ex.Message)
        End Try

    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The same captured-only copy applies to key "71D". Without a capture, Total is
                ' not cleared.
                If .Item("71D").Capturado = True Then
                    mCONCEPTOS.Item("71D").Total = mCONCEPTOS.Item("71D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " + ex.Message)
        End Try

    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado = True Then
                    mCONCEPTOS.Item("72").Total = mCONCEPTOS.Item("72").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " + ex.Message)
        End Try

    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Key "73" is shared with `d_73_CuotaEMME_`, which applies the identical copy from
                ' Cap1.
                If .Item("73").Capturado = True Then
                    mCONCEPTOS.Item("73").Total = mCONCEPTOS.Item("73").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " + ex.Message)
        End Try

    End Function

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado = True Then
                    mCONCEPTOS.Item("74").Total = mCONCEPTOS.Item("74").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " + ex.Message)
        End Try

    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado = True Then
                    mCONCEPTOS.Item("75").Total = mCONCEPTOS.Item("75").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " + ex.Message)
        End Try

    End Function

    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Concept 77 as a union fee: a captured amount overrides everything. Otherwise only
            ' workers whose type code begins with "SM" are charged, and the amount depends on the
            ' company key.
            With mCONCEPTOS

                With mTRABAJADOR

                    If mCONCEPTOS.Item("77").Capturado = True Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else

                        ' Mid on a type code shorter than two characters returns the shorter text
                        ' rather than failing, so such workers simply do not match "SM".
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then

                            ' Companies "001" and "002" pay 5% of the daily wage per unit of the
                            ' DNOM concept. For example, a daily wage of 400 with DNOM at 15 gives
                            ' 400 × 0.05 × 15 = 300. DNOM must already be computed, or this uses
                            ' its stale or zero value.
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            ' Company "004" pays a flat 284 regardless of wage. For an "SM" worker
                            ' of any other company, Total is left as it was.
                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If

                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " + ex.Message)
        End Try

    End Function

    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Parking (key "78") uses the captured-only copy, so an uncaptured period keeps
                ' the prior Total.
                If .Item("78").Capturado = True Then
                    mCONCEPTOS.Item("78").Total = mCONCEPTOS.Item("78").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " + ex.Message)
        End Try

    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Key "78A" is independent of "78" and uses the same rule.
                If .Item("78A").Capturado = True Then
                    mCONCEPTOS.Item("78A").Total = mCONCEPTOS.Item("78A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " + ex.Message)
        End Try

    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Key "79" uses the same captured-only copy from Cap1.
                If .Item("79").Capturado = True Then
                    mCONCEPTOS.Item("79").Total = mCONCEPTOS.Item("79").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " + ex.Message)
        End Try

    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado = True Then
                    mCONCEPTOS.Item("80").Total = mCONCEPTOS.Item("80").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " + ex.Message)
        End Try

    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Key "81" uses the same captured-only copy from Cap1.
                If .Item("81").Capturado = True Then
                    mCONCEPTOS.Item("81").Total = mCONCEPTOS.Item("81").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " + ex.Message)
        End Try

    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Keys "82" and "83" are handled identically, each copying only its own Cap1.
                If .Item("82").Capturado = True Then
                    mCONCEPTOS.Item("82").Total = mCONCEPTOS.Item("82").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " + ex.Message)
        End Try

    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado = True Then
                    mCONCEPTOS.Item("83").Total = mCONCEPTOS.Item("83").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " + ex.Message)
        End Try

    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    mCONCEPTOS.Item("84").Total = mCONCEPTOS.Item("84").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " + ex.Message)
        End Try

    End Function

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Key "84A" is separate from "84". Each is set only when its own entry is
                ' captured.
                If .Item("84A").Capturado = True Then
                    mCONCEPTOS.Item("84A").Total = mCONCEPTOS.Item("84A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " + ex.Message)
        End Try

    End Function
    '**************** DESCUENTOS *****************

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This writes the same key "69" as `d_69_DESCUENTO_TIENDA_`. The two functions
                ' produce identical results, so calling either one, or both, gives the same Total.
                If .Item("69").Capturado = True Then
                    mCONCEPTOS.Item("69").Total = mCONCEPTOS.Item("69").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " + ex.Message)
        End Try

    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This repeats the key "73" rule from `d_73_CUOTA_REPOSICION_EQ_`, so both agree
                ' on the result.
                If .Item("73").Capturado = True Then
                    mCONCEPTOS.Item("73").Total = mCONCEPTOS.Item("73").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " + ex.Message)
        End Try

    End Function

    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Key "77" is also written by `d_77_CUOTA_SINDICAL_MUSICOS_` under different rules.
            ' Whichever runs later decides the final Total.
            With mCONCEPTOS

                With mTRABAJADOR

                    ' Unlike the pass-through functions, Total is reset to zero first, so an
                    ' uncaptured period never carries over an earlier value.
                    mCONCEPTOS.Item("77").Total = 0.0

                    If mCONCEPTOS.Item("77").Capturado = True Then

                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is read as a count of hours, priced at one eighth of the daily
                            ' wage. For example, a daily wage of 400 and 3 hours gives 50 × 3 =
                            ' 150.
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            ' A nonzero Cap2 is a fixed amount that replaces the hour-based figure
                            ' computed just above. With Cap1 = 3 and Cap2 = 120, the result is
                            ' 120.
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " + ex.Message)
        End Try

    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Key "85" is charged only when captured.
                If .Item("85").Capturado = True Then
                    mCONCEPTOS.Item("85").Total = mCONCEPTOS.Item("85").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + ex.Message)
        End Try

    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    mCONCEPTOS.Item("86").Total = mCONCEPTOS.Item("86").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + ex.Message)
        End Try

    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Key "87" is charged only when captured.
                If .Item("87").Capturado = True Then
                    mCONCEPTOS.Item("87").Total = mCONCEPTOS.Item("87").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " + ex.Message)
        End Try

    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado = True Then
                    mCONCEPTOS.Item("90").Total = mCONCEPTOS.Item("90").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
        End Try

    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Keys "90" and "91" use the same captured-only copy, each reading its own Cap1.
                If .Item("91").Capturado = True Then
                    mCONCEPTOS.Item("91").Total = mCONCEPTOS.Item("91").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
        End Try

    End Function

    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ua As Double
                With mTRABAJADOR
                    With mPERIODO
                        ' The overdraft ignores Capturado. Cap1 is always overwritten with the
                        ' amount returned for the trimmed worker key, the period's current
                        ' sequence and the period key, so any manual capture is replaced on each
                        ' run.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        ' Total mirrors the fetched amount, so Cap1 and Total stay equal after
                        ' this call.
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " + ex.Message)
        End Try
    End Function
    '******************* DEDUCCIONES.... *****************

    '**************** AJUSTES Y REDONDEO ***************
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim iValue As Integer
                ' Cash workers ("EFECTIVO", compared after trimming and upper-casing) are adjusted
                ' on TOTA. Every other payment type is adjusted on CHEQ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' The worker's prior adjustment is added before truncating toward zero. For
                    ' example, TOTA 1234.56 plus 0.30 gives 1234.86, which truncates to 1234. The
                    ' result must fit in an Integer, or the conversion throws and the catch below
                    ' swallows it.
                    iValue = Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                    ' The fractional remainder goes to AJUS. In the example this is 0.86. A
                    ' negative net of −10.40 gives AJUS −0.40, because truncation moves toward
                    ' zero.
                    .Item("AJUS").Total = (.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - iValue

                    ' The net pay becomes a whole number. Adding the removed fraction to DEDU
                    ' keeps the net-equals-perceptions-minus-deductions balance intact.
                    .Item("TOTA").Total = iValue
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                Else

                    ' This is the same truncation applied to CHEQ. For example, CHEQ 5000.75 plus
                    ' 0 gives CHEQ 5000 and AJUS 0.75.
                    iValue = Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                    .Item("AJUS").Total = (.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - iValue

                    .Item("CHEQ").Total = iValue
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " + ex.Message)
        End Try

    End Function
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' Only cash workers are rounded. For other payment types REDO, TOTA and DEDU are
                ' left unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    Dim iTmp As Double, aValue As Double
                    ' `Math.Round` with zero digits rounds a midpoint to the nearest even number.
                    ' So 1234.5 becomes 1234, while 1235.5 becomes 1236.
                    iTmp = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference can be negative. For example, TOTA 1234.56 rounds to 1235,
                    ' leaving −0.44, which is then rounded to two decimals to remove
                    ' floating-point noise.
                    aValue = .Item("TOTA").Total - iTmp
                    aValue = Math.Round(aValue, 2)

                    ' REDO holds the signed difference. A negative value lowers DEDU, balancing
                    ' the increase in TOTA.
                    .Item("REDO").Total = aValue
                    .Item("TOTA").Total = iTmp
                    ' If `d_AJUS_AJUSTES_` already ran for this cash worker, TOTA is already
                    ' whole, so REDO comes out 0 and DEDU does not change.
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try
    End Function
    '**************** AJUSTES Y REDONDEO ***************

End Class
