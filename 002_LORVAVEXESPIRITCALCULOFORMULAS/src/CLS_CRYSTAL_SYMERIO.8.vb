' Deduction formulas for payroll calculation. Each function receives a worker, a period and a
' collection of concepts keyed by code, and sets the Total of one deduction concept. Most
' functions copy the captured amount Cap1 into Total when the concept is flagged Capturado;
' otherwise they leave Total as it was. A few compute a default when nothing was captured. d_65A
' uses the worker's category and company, d_66 spreads a global policy amount across a bimester,
' and d_77 applies company rules. d_66 reads concept 56 and d_77_CUOTA_SINDICAL_MUSICOS_ reads
' DNOM, so both must already hold their Totals. Keys 69, 73 and 77 are each written by two
' functions, so the one called last decides the value.
Option Strict Off
Option Explicit On
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SYMERIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets Total to Cap1 only when the concept is captured. Total is never cleared here, so an
    ''' uncaptured concept keeps whatever Total it had on entry. The function declares no return
    ''' type and returns nothing, so with Option Strict Off the caller gets Nothing. It works only
    ''' through its side effect on mCONCEPTOS.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Each .Item("63") inside the With block is a separate lookup in the collection.
                ' Any exception thrown here skips the assignment and is reported by the Catch
                ' below.
                If .Item("63").Capturado = True Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With

        Catch ex As System.Exception
            ' Errors are shown to the user and swallowed. The function then returns normally, the
            ' concept's Total keeps its value from before the call, and the caller can go on to
            ' other concepts.
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same captured-only rule. Only Cap1 is used, and Cap2 and Cap3 are never
    ''' consulted.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured input has priority. Only when nothing was captured does the worker-based default
    ''' below apply. The mSALDOS parameter is part of the signature, and callers must supply it even
    ''' though the body reads no balances.
    ''' </summary>
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
                    .Item("65A").Total = .Item("65A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                    .Item("65A").Total = 5
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the captured Cap1 as the amount, with no limit or sign check. A negative or zero
    ''' capture is stored as given.
    ''' </summary>
    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("65B").Capturado = True Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only the captured flag matters. A captured concept with Cap1 = 0 overwrites any earlier
    ''' Total with 0.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("65C").Capturado = True Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function

    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("65F").Capturado = True Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The outer With blocks on the worker and period have no effect on lookups. Every bare .Item
    ''' resolves against the innermost With, mCONCEPTOS. mANUALES is a second concept collection
    ''' that carries running bimester accumulations.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Concept 56 gates this deduction. When its Total is 0, concept 66 is
                        ' forced to 0 even if an amount was captured, so 56 must be calculated
                        ' before this function runs.
                        If .Item("56").Total <> 0 Then
                            If .Item("66").Capturado = True Then
                                ' Takes the first nonzero of Cap1, Cap2 and Cap3 in that order.
                                ' When all three are 0, the final Else stores Cap1, which is 0.
                                If .Item("66").Cap1 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                ElseIf .Item("66").Cap2 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If
                            ElseIf mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                ' The last period of a bimester charges exactly the remainder,
                                ' which also makes up for earlier periods that were skipped or
                                ' short. Example: with a policy of 300 over 4 periods, each
                                ' regular period charges 75. At the bimester end, an accumulation
                                ' of 225 leaves 75, and an accumulation of 200 leaves 100.
                                If mPERIODO.IsBimestreFin = True Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                Else
                                    ' Regular periods charge an equal share of the policy, not the
                                    ' remainder, so amounts missed earlier are recovered only at
                                    ' the bimester end.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If
                            Else
                                ' The accumulation has reached or passed the policy amount, so
                                ' nothing more is charged this period.
                                .Item("66").Total = 0
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the captured Cap1 as the amount. No cap against income or accumulated balances is
    ''' applied here.
    ''' </summary>
    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("67").Capturado = True Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try

    End Function

    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function

    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("68A").Capturado = True Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 69 is also written by d_69_NotasConsumo_ with the same rule, so calling both gives the
    ''' same Total.
    ''' </summary>
    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try

    End Function

    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("70").Capturado = True Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try

    End Function

    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("71D").Capturado = True Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try

    End Function

    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("72").Capturado = True Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 73 is also written by d_73_CuotaEMME_ with an identical rule, so the order of those two
    ''' calls does not change the result.
    ''' </summary>
    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try

    End Function

    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("74").Capturado = True Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try

    End Function

    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("75").Capturado = True Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured input wins. Otherwise the default depends on worker type and company. The Total of
    ''' concept DNOM must already be set before this runs.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("77").Capturado = True Then
                    .Item("77").Total = .Item("77").Cap1
                ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Then
                        ' Five percent of the daily salary, multiplied by the DNOM Total. Example:
                        ' a daily salary of 400 and a DNOM of 15 give 20 × 15 = 300.
                        .Item("77").Total = (mTRABAJADOR.SueldoDiario * 0.05) * .Item("DNOM").Total
                    End If
                    ' Company "004" gets the flat 284 regardless of salary. Any other company
                    ' leaves Total unchanged, because neither If matches.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" Then
                        .Item("77").Total = 284
                    End If
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try

    End Function

    Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("78").Capturado = True Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-only rule. A Total set here by an earlier call remains when the concept is not
    ''' captured.
    ''' </summary>
    Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("78A").Capturado = True Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function

    Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("79").Capturado = True Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is stored as captured, without rounding or validation.
    ''' </summary>
    Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("80").Capturado = True Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try

    End Function

    Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("81").Capturado = True Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("82").Capturado = True Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try

    End Function

    Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("83").Capturado = True Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try

    End Function

    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function

    Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("84A").Capturado = True Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes the same key 69 as d_69_DESCUENTO_TIENDA_, with the same captured-only rule.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Shares key 73 with d_73_CUOTA_REPOSICION_EQ_, so both functions yield the same Total from
    ''' the same captured data.
    ''' </summary>
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Also writes key 77, which d_77_CUOTA_SINDICAL_MUSICOS_ uses for its own rule. Whichever of
    ''' the two runs last determines the final Total.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The unconditional reset means an uncaptured concept ends at 0. This discards any
                ' value set by an earlier call on key 77.
                .Item("77").Total = 0
                If .Item("77").Capturado = True Then
                    If .Item("77").Cap1 <> 0 Then
                        ' Cap1 is read as a number of hours at an hourly rate of one eighth of the
                        ' daily salary. Example: a daily salary of 400 and 3 hours give 50 × 3 =
                        ' 150.
                        .Item("77").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("77").Cap1
                    End If
                    ' Cap2 is a direct amount checked after the hours, so it overrides them. With
                    ' Cap1 = 3 and Cap2 = 200, the Total is 200.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies Cap1 only when captured, otherwise leaves the existing Total in place.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function

    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same captured-only copy as the other simple deductions. Nothing is derived from the
    ''' worker or the period.
    ''' </summary>
    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("87").Capturado = True Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the captured Cap1 for key 90. The worker and period parameters are passed but not
    ''' read.
    ''' </summary>
    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("90").Capturado = True Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same rule to key 91: captured Cap1 becomes Total, and otherwise Total is left
    ''' unchanged.
    ''' </summary>
    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("91").Capturado = True Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function


End Class
