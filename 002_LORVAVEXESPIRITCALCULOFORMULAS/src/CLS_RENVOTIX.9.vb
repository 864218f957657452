' Fills in the Total of payroll deduction and day-count entries in a concepts collection keyed by
' string codes, one function per entry. Most functions copy the captured amount Cap1 into Total
' when the entry is marked Capturado and otherwise leave Total as it was. A few compute the value
' instead: entry 66 from annual accumulations and a global policy amount, entry 77 from the daily
' wage, entry 99 from a lookup, REDO by rounding the cash total, and DIASF by counting absence
' rows in the global gdtFALTAS table. Several read entries that other formulas must already have
' filled (56, DNOM, TOTA, DEDU), so they depend on calling order. Every function catches its own
' exceptions and shows them in a message box rather than passing them on, and none sets a return
' value.
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADOR
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_VARIABLES


Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets entry 66 only for workers whose entry 56 has a nonzero total. A captured value
    ''' overrides the calculation. Otherwise the policy amount in gPARAMS02.PolizaSeguroInfonavit is
    ''' spread over the bimester using the bimonthly amount already accumulated in the annual
    ''' collection. Example with policy 300 and 4 periods per bimester: a normal period gives 75. At
    ''' bimester end with 280 accumulated it gives 20. Once 300 or more has accumulated it gives 0.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS

                        ' Entry 56 gates the whole calculation: with a zero total, entry 66 is
                        ' forced to zero even if it was captured.
                        If .Item("56").Total <> 0.0# Then 'SI TIENE INFONAVIT
                            If .Item("66").Capturado Then
                                ' Takes the first nonzero of Cap1, Cap2 and Cap3 in that order. If
                                ' all three are zero, the fallback assigns Cap1, which is zero.
                                If .Item("66").Cap1 <> 0.0# Then   'EN AQUI ESTA CAPTURADO IMSS
                                    .Item("66").Total = .Item("66").Cap1
                                ElseIf .Item("66").Cap2 <> 0.0# Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf .Item("66").Cap3 <> 0.0# Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If

                                ' Leaving here keeps the proration below from overwriting the
                                ' captured amount.
                                Exit Function
                            End If
                            ' Inside this block .Item reads the annual collection, so the
                            ' per-period entry has to be written through mCONCEPTOS by name.
                            With mANUALES

                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then ''''''ver el BUTSO
                                    ' At bimester end only the missing remainder is charged, so
                                    ' any rounding left over from earlier even shares is absorbed
                                    ' there.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    Else
                                        ' Ordinary periods charge an equal share of the full
                                        ' policy, whatever has accumulated so far, as long as the
                                        ' accumulated amount is still below the policy.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    mCONCEPTOS.Item("66").Total = 0.0#
                                End If
                            End With

                        Else
                            .Item("66").Total = 0.0#
                        End If

                    End With

                End With
            End With
        Catch ex As Exception
            ' Any failure, such as a missing entry code, is only displayed. Entry 66 keeps
            ' whatever Total it had at that moment.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, repeated by most of the functions below: a captured entry gets Cap1 as
    ''' its Total. An uncaptured entry is left untouched rather than zeroed, so it keeps any value
    ''' set earlier. Cap2 and Cap3 are not read.
    ''' </summary>
    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("67").Capturado Then .Item("67").Total = .Item("67").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule for entry 68. The worker and period arguments are accepted for a
    ''' uniform signature but not read.
    ''' </summary>
    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only rule for entry 68A.
    ''' </summary>
    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("68A").Capturado Then .Item("68A").Total = .Item("68A").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only rule for entry 69. d_69_NotasConsumo_ writes the same entry, so if both run,
    ''' the later one's result stands.
    ''' </summary>
    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only rule for entry 70.
    ''' </summary>
    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 71D.
    ''' </summary>
    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 72.
    ''' </summary>
    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 73, which is shared with d_73_CuotaEMME_.
    ''' </summary>
    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 74.
    ''' </summary>
    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 75.
    ''' </summary>
    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured value wins. Otherwise only worker types beginning with "SM" are charged.
    ''' Companies "001" and "002" pay 5% of the daily wage times the days in entry DNOM, so DNOM
    ''' must already be computed. For example, a daily wage of 400 over 15 days gives 400 × 0.05 ×
    ''' 15 = 300. Company "004" pays a flat 284. Any other type or company leaves Total unchanged.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The inner With makes .TipoTrabajador, .ClaveCompania and .SueldoDiario refer to
                ' the worker, so entry lookups name mCONCEPTOS explicitly.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                        Exit Function
                    End If

                    '   Esto es lo que se pide para la cuota sindical

                    If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If .ClaveCompania.Trim = "004" Then
                            mCONCEPTOS.Item("77").Total = 284.0#
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 78.
    ''' </summary>
    Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 78A.
    ''' </summary>
    Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 79.
    ''' </summary>
    Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 80.
    ''' </summary>
    Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 81.
    ''' </summary>
    Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 82.
    ''' </summary>
    Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule for entry 83.
    ''' </summary>
    Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule for entry 84.
    ''' </summary>
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule for entry 84A.
    ''' </summary>
    Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Writes entry 69 exactly as d_69_DESCUENTO_TIENDA_ does, so the two are interchangeable for
    ''' that entry.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes entry 73 exactly as d_73_CUOTA_REPOSICION_EQ_ does.
    ''' </summary>
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works on entry 77, the same entry as d_77_CUOTA_SINDICAL_MUSICOS_. Unlike the capture-only
    ''' functions, it resets Total to zero first, so an uncaptured entry ends at zero.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0.0#
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is treated as a number of hours valued at one eighth of the daily
                        ' wage. For example, a daily wage of 400 and 3 hours gives 400 / 8 × 3 =
                        ' 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0.0# Then
                            mCONCEPTOS.Item("77").Total = .SueldoDiario / 8.0# * mCONCEPTOS.Item("77").Cap1    'se supone que la maneja en horas
                        End If
                        ' Because it is checked second, a nonzero Cap2 replaces the hour-based
                        ' amount as a fixed sum.
                        If mCONCEPTOS.Item("77").Cap2 <> 0.0# Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Capture-only rule for entry 85.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 86.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Capture-only rule for entry 87.
    ''' </summary>
    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 90.
    ''' </summary>
    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only rule for entry 91.
    ''' </summary>
    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Entry 99 is always recalculated, whether or not it was captured. Cap1 is overwritten with
    ''' the GetSobreGiro lookup and then copied to Total.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim vMoto As Double
                        ' The worker key is named explicitly, while .SecuenciaActual and .Clave
                        ' resolve against the innermost With, which is the period.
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
    ''' Applies only to workers whose trimmed payment type, compared in upper case, is "EFECTIVO".
    ''' It must run after TOTA and DEDU hold their final values.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round without a mode rounds ties to even, so 1234.5 becomes 1234 and
                    ' 1235.5 becomes 1236.
                    Dim lTOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is computed before TOTA is overwritten. For a total of
                    ' 1234.30 it gives 0.30, and for 1234.56 it gives 1234.56 − 1235 = −0.44.
                    Dim lREDO As Double = .Item("TOTA").Total - lTOTA
                    ' Rounding to cents strips floating-point residue from the subtraction.
                    lREDO = Math.Round(lREDO, 2)

                    .Item("REDO").Total = lREDO
                    .Item("TOTA").Total = lTOTA

                    ' Adding the difference to deductions keeps the reduction in TOTA matched by
                    ' DEDU. A total rounded up adds a negative amount, such as −0.44.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for the aguinaldo day count DAGU.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only rule for the PTU day count DPTU.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Counts unjustified absence days for the period. A captured value wins. Otherwise the days
    ''' are counted only when gPARAMS02.PagoVigencia is exactly "NO", and for any other setting
    ''' Total is left unchanged. It is Overridable, so a derived class can replace the counting
    ''' rule.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    Dim ldRow() As DataRow
                    Dim lsFILTRO As String
                    Dim li As Integer = 0

                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                        Exit Function
                    End If

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date
                        ' Setting "A" counts absences inside the period's cut-off dates. Any other
                        ' value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            lFechaInicial = mPERIODO.FechaCorteInicial
                            lFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            lFechaInicial = mPERIODO.FechaInicial
                            lFechaFinal = mPERIODO.FechaFinal
                        End If

                        ' If the worker's last movement falls inside the window, counting starts
                        ' from that date, so absences recorded before it are excluded.
                        If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                            lFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Matches the worker key, the date range formatted as dd/MM/yyyy, and rows
                        ' of type 'F'. Each matching row counts as one day.
                        lsFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                        ldRow = gdtFALTAS.Select(lsFILTRO)
                        li = ldRow.Length
                        ' Payroll type "1" is capped at 6 days. For example, 8 matching rows are
                        ' counted as 6, while other payroll types keep the full count.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And li > 6 Then li = 6 '' DIAS MAXIMOS POR INCIDENCIA 
                        ' Cap1 also receives the count, so later readers of Cap1 see the same
                        ' figure as Total.
                        .Item("DIASF").Cap1 = li
                        .Item("DIASF").Total = li
                    End If
                End With
            End With
        Catch ex As Exception
            ' The message here has no space before the colon, unlike the other handlers. Errors
            ' leave DIASF as it was.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

End Class
