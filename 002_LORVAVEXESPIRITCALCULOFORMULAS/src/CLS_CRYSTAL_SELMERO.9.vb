' Each method works out one payroll deduction concept for a worker and period, writing it into the
' Total of an entry in the shared concepts collection, looked up by a code string. Nothing is
' returned. Most methods just copy the captured amount Cap1 into Total when the entry is flagged
' Capturado, and otherwise leave Total unchanged. A few derive the amount instead. Concept 66
' comes from a policy parameter spread over the periods of a bimester, 77 from the daily salary,
' and 99 from a lookup. The last two methods round the net amount ("TOTA" or "CHEQ") and move the
' removed fraction into "DEDU". Several methods read totals that are already in the collection
' ("56", "DNOM", "TOTA", "CHEQ", "DEDU"), so their results depend on what ran before them. Every
' method catches its own exceptions and shows them in a message box, so a failure never stops the
' caller.
Imports LORVAVEX.ESPIRIT.CLASES
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SELMERO

    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 66 from the policy amount gPARAMS02.PolizaSeguroInfonavit. A captured value
    ''' always wins over the calculation. Otherwise the policy is charged in equal shares over the
    ''' bimester, and the last period charges only what is still missing. mANUALES supplies
    ''' AcumuladoBimestral, the amount already charged in the bimester. For example, with a policy
    ''' of 300 and PeriodosBimestre of 4, each period charges 75. At the bimester end, an
    ''' accumulated 225 yields 75, while 200 yields 100. An accumulated amount of 300 or more yields
    ''' 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mrTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mrPERIODO As CLS_PERIODO = mPERIODO
            Dim mrCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mAcumulados As CLS_COLLECTION_CONCEPTOS = mANUALES

            With mrCOLLECTION_CONCEPTOS
                ' Concept 66 depends on concept 56 having a nonzero Total. Without it, 66 is
                ' forced to 0 even when it was captured, because this check runs before the
                ' captured branch.
                If .Item("56").Total = 0 Then
                    .Item("66").Total = 0
                    Exit Function
                End If

                ' The first nonzero of Cap1, Cap2 and Cap3 is used, in that order. For example,
                ' Cap1 = 0 and Cap2 = 120 gives 120.
                If .Item("66").Capturado Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    ElseIf .Item("66").Cap2 <> 0 Then
                        .Item("66").Total = .Item("66").Cap2
                    ElseIf .Item("66").Cap3 <> 0 Then
                        .Item("66").Total = .Item("66").Cap3
                    Else
                        ' All three captured values are zero here, so this sets Total to 0.
                        .Item("66").Total = .Item("66").Cap1
                    End If
                    Exit Function
                End If

                ' Once the accumulated amount reaches the policy, nothing more is charged this
                ' bimester. This keeps the sum over the bimester from exceeding the policy.
                If mAcumulados.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    If mrPERIODO.IsBimestreFin Then
                        ' At the bimester end, the remainder is charged instead of the usual
                        ' share. This makes up for any earlier period whose share was missed.
                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mAcumulados.Item("66").AcumuladoBimestral
                    Else
                        ' Mid-bimester periods charge an even share, whatever has accumulated so
                        ' far.
                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mrPERIODO.PeriodosBimestre
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            ' Any exception raised above ends up here. It is only displayed, so the entry keeps
            ' whatever Total it held when the exception occurred.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 into Total. When the entry is not captured, Total is left as it
    ''' already stood in the collection and is not reset to zero. The same holds for every method
    ''' below built this way.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' The key "71D" must match the collection's entry code exactly, suffix included.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 77 here is a union fee for workers whose TipoTrabajador, once trimmed, starts with
    ''' "SM". A captured Cap1 overrides any calculation.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mrTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                ElseIf Mid(mrTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    ' Companies "001" and "002" are charged 5% of the daily salary per day counted
                    ' in "DNOM". For example, SueldoDiario 400 with DNOM 7 gives 400 × 0.05 × 7 =
                    ' 140. "DNOM" must already hold its value for this to be meaningful.
                    If mrTRABAJADOR.ClaveCompania.Trim = "001" Or mrTRABAJADOR.ClaveCompania.Trim = "002" Then
                        .Item("77").Total = (mrTRABAJADOR.SueldoDiario * 0.05) * .Item("DNOM").Total
                    End If

                    ' Company "004" gets a fixed 284 regardless of days or salary. For an "SM"
                    ' worker in any other company, Total keeps its previous value.
                    If mrTRABAJADOR.ClaveCompania.Trim = "004" Then
                        .Item("77").Total = 284
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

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

    ''' <summary>
    ''' Writes the same key "69" as d_69_DESCUENTO_TIENDA_. If both run, the one that runs later
    ''' sets the final Total, although with identical logic they produce the same result.
    ''' </summary>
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

    ''' <summary>
    ''' Shares key "73" with d_73_CUOTA_REPOSICION_EQ_ and uses the same captured-copy logic.
    ''' </summary>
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
    ''' Also writes key "77", which d_77_CUOTA_SINDICAL_MUSICOS_ uses too. Unlike that method, Total
    ''' is first reset to 0, so an entry that is not captured always ends at 0.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mrTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR

                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    ' Cap1 is a number of hours, charged at an hourly rate of SueldoDiario / 8.
                    ' For example, SueldoDiario 400 with Cap1 = 3 gives 50 × 3 = 150.
                    If .Item("77").Cap1 <> 0 Then
                        .Item("77").Total = (mrTRABAJADORc.SueldoDiario / 8) * .Item("77").Cap1
                    End If

                    ' A nonzero Cap2 is a fixed amount that replaces the hour-based figure,
                    ' because it is assigned after it. Cap1 = 3 with Cap2 = 200 gives 200.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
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
    ''' Cap1 is overwritten on every run with the result of CLS_CONCEPTO.GetSobreGiro, using the
    ''' worker key, the period's current sequence and the period key. Any value captured in Cap1 is
    ''' therefore replaced, and Total mirrors the looked-up amount.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim UnidadAdministrativa As Double

            With mCONCEPTOS
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the worker's AJUSTE_anterior to the net amount and keeps only its whole part. Cash
    ''' payment ("EFECTIVO", compared case-insensitively after trimming) uses "TOTA", and any other
    ''' payment type uses "CHEQ". The cut fraction is stored in "AJUS" and added to "DEDU", so the
    ''' deductions grow by exactly what the net lost.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Total As Integer
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Fix truncates toward zero, so negatives keep their sign in the fraction. For
                    ' example, TOTA 1234.56 plus AJUSTE_anterior 0.30 gives Total 1234 and AJUS
                    ' 0.86. A net of -10.4 gives -10 and AJUS -0.4. A sum outside the Integer
                    ' range makes CInt throw before anything is written.
                    Total = CInt(Fix(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                    ' The fraction must be computed from the original TOTA, before the next line
                    ' overwrites it with the whole number.
                    .Item("AJUS").Total = (.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - Total
                    .Item("TOTA").Total = Total
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                Else
                    ' Same steps as the cash branch, applied to "CHEQ". "TOTA" is left untouched
                    ' for non-cash workers.
                    Total = CInt(Fix(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = (.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - Total
                    .Item("CHEQ").Total = Total
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the cash net "TOTA" to a whole amount. The difference goes into "REDO" and is added
    ''' to "DEDU". Non-cash workers are skipped entirely, so their "REDO" keeps its previous value.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds a midpoint to the nearest even number. So
                    ' 1234.5 becomes 1234 and 1235.5 becomes 1236, not always upward.
                    Dim Total As Double = Round(.Item("TOTA").Total, 0)
                    ' REDO is original minus rounded, so it is negative when the amount was
                    ' rounded up. For example, 1234.56 becomes 1235, giving REDO -0.44 and
                    ' lowering DEDU by 0.44. A TOTA that is already whole, such as after
                    ' d_AJUS_AJUSTES_ has truncated it, gives REDO 0.
                    Dim Redondeo As Double = .Item("TOTA").Total - Total
                    ' The second rounding keeps the stored difference to two decimals. This drops
                    ' floating-point residue from the subtraction, such as 0.4399999 instead of
                    ' 0.44.
                    Redondeo = Round(Redondeo, 2)
                    .Item("REDO").Total = Redondeo
                    .Item("TOTA").Total = Total
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


End Class
