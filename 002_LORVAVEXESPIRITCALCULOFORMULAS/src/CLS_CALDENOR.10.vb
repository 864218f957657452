' Deduction formulas for the payroll calculation class. Each method receives a worker, a period
' and a collection of concepts keyed by code, and writes that concept's amount into its Total.
' Most methods copy the first captured value into Total when the concept was captured. A few
' derive the amount: housing insurance spread over a bimester, union dues by company, unpaid hours
' from the daily wage, and an overdraft lookup. The adjustment and rounding methods work on the
' net totals TOTA or CHEQ and add the trimmed fraction to DEDU, so those totals must already be
' computed when they run.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO


    '3.1.22
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' The amount is charged only when concept 56 has a nonzero total. A captured entry wins.
        ' Otherwise the policy amount in gPARAMS02 is spread evenly over the bimester's periods,
        ' and the last period tops up to the policy using the bimonthly accumulation held in
        ' mANUALES. Example: a policy of 300 over 4 periods charges 75 in each of periods 1 to 3;
        ' at the bimester end, with 225 accumulated, it charges 300 − 225 = 75.
        Dim F As CLS_CONCEPTO
        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Dim colman As CLS_COLLECTION_CONCEPTOS
        Try

            T = mTRABAJADOR
            P = mPERIODO
            col = mCONCEPTOS
            colman = mANUALES

            ' A zero total in concept 56 forces this concept to 0, even if it was captured.
            If col.Item("56").Total <> 0 Then ' cotiza 

                ' Captured values are tried in order Cap1, Cap2, Cap3, and the first nonzero one
                ' becomes the Total. When all three are zero, the Else branch assigns Cap1, so the
                ' Total is 0.
                If col.Item("66").Capturado Then
                    If col.Item("66").Cap1 <> 0 Then
                        col.Item("66").Total = col.Item("66").Cap1
                    ElseIf col.Item("66").Cap2 <> 0 Then
                        col.Item("66").Total = col.Item("66").Cap2
                    ElseIf col.Item("66").Cap3 <> 0 Then
                        col.Item("66").Total = col.Item("66").Cap3
                    Else
                        col.Item("66").Total = col.Item("66").Cap1
                    End If
                ElseIf colman.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    ' The closing period charges the exact difference instead of another even
                    ' share, which absorbs leftovers from the division. Example: a policy of 100
                    ' over 3 periods charges 33.333… per period, and the end period charges 100
                    ' minus whatever has accumulated.
                    If P.IsBimestreFin Then
                        col.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - colman.Item("66").AcumuladoBimestral
                    Else
                        col.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / P.PeriodosBimestre
                    End If
                Else
                    col.Item("66").Total = 0
                End If
            Else
                col.Item("66").Total = 0
            End If

        Catch ex As Exception
            ' Any exception, such as an unusable code in the collection, is shown in a message box
            ' with the method name and then swallowed. The concept keeps whatever Total it had,
            ' and the caller carries on.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            ' Uncaptured concepts are not touched here, so their Total keeps the value it had
            ' before this call instead of being reset to zero.
            If col.Item("67").Capturado Then col.Item("67").Total = col.Item("67").Cap1

        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            ' Captured concepts use Cap1 only; Cap2 and Cap3 are ignored, unlike concept 66.
            If col.Item("68").Capturado Then col.Item("68").Total = col.Item("68").Cap1

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("68A").Capturado Then col.Item("68A").Total = col.Item("68A").Cap1

        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            ' Concept 69 is also written by d_69_NotasConsumo_ with the same captured rule, so
            ' either method produces the same Total.
            If col.Item("69").Capturado Then col.Item("69").Total = col.Item("69").Cap1

        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("70").Capturado Then col.Item("70").Total = col.Item("70").Cap1

        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("71D").Capturado Then col.Item("71D").Total = col.Item("71D").Cap1

        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("72").Capturado Then col.Item("72").Total = col.Item("72").Cap1

        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            ' Concept 73 is also written by d_73_CuotaEMME_ with the identical Cap1 rule.
            If col.Item("73").Capturado Then col.Item("73").Total = col.Item("73").Cap1

        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("74").Capturado Then col.Item("74").Total = col.Item("74").Cap1

        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("75").Capturado Then col.Item("75").Total = col.Item("75").Cap1

        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Dim T As CLS_TRABAJADORc
        Try

            col = mCONCEPTOS
            T = mTRABAJADOR
            ' A captured value overrides the computed union fee for this worker and period.
            If col.Item("77").Capturado Then
                col.Item("77").Total = col.Item("77").Cap1
            Else

                ' The fee applies only to worker types whose first two characters are "SM". Other
                ' types, and SM workers of companies other than 001, 002 and 004, keep their
                ' previous Total.
                If (Mid(T.TipoTrabajador.Trim, 1, 2) = "SM") Then
                    ' Companies 001 and 002 charge 5% of the daily wage for each unit in the DNOM
                    ' total, so DNOM must be calculated before this method. Example: a daily wage
                    ' of 400 with DNOM 15 gives 400 × 0.05 × 15 = 300.
                    If T.ClaveCompania.Trim = "001" Or T.ClaveCompania.Trim = "002" Then col.Item("77").Total = T.SueldoDiario * 0.05 * col.Item("DNOM").Total
                    ' Company 004 charges a flat 284 per period, regardless of wage or days.
                    If T.ClaveCompania.Trim = "004" Then col.Item("77").Total = 284
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("78").Capturado Then col.Item("78").Total = col.Item("78").Cap1

        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("78A").Capturado Then col.Item("78A").Total = col.Item("78A").Cap1

        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("79").Capturado Then col.Item("79").Total = col.Item("79").Cap1

        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("80").Capturado Then col.Item("80").Total = col.Item("80").Cap1

        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("81").Capturado Then col.Item("81").Total = col.Item("81").Cap1

        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS

            If col.Item("82").Capturado Then col.Item("82").Total = col.Item("82").Cap1

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("83").Capturado Then col.Item("83").Total = col.Item("83").Cap1

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("84").Capturado Then col.Item("84").Total = col.Item("84").Cap1

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("84A").Capturado Then col.Item("84A").Total = col.Item("84A").Cap1

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS

        Try

            col = mCONCEPTOS
            If col.Item("69").Capturado Then col.Item("69").Total = col.Item("69").Cap1

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try

    End Function
    '3.1.21
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS

        Try

            col = mCONCEPTOS
            If col.Item("73").Capturado Then col.Item("73").Total = col.Item("73").Cap1

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try

    End Function
    '3.1.21
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Dim T As CLS_TRABAJADORc

        Try
            col = mCONCEPTOS
            T = mTRABAJADOR

            ' The total is cleared first, so an uncaptured concept 77 ends at 0 here rather than
            ' keeping an earlier value. This differs from d_77_CUOTA_SINDICAL_MUSICOS_, which
            ' writes the same code, so whichever of the two runs later determines the result.
            col.Item("77").Total = 0

            If col.Item("77").Capturado Then
                ' Cap1 is treated as a count of hours, priced at one eighth of the daily wage.
                ' Example: a daily wage of 400 gives 50 per hour, and 3 hours give 150.
                If col.Item("77").Cap1 <> 0 Then
                    col.Item("77").Total = (T.SueldoDiario / 8) * col.Item("77").Cap1
                End If
                ' Cap2 is checked after Cap1, so a nonzero Cap2 replaces the hours-based amount
                ' with a fixed amount.
                If col.Item("77").Cap2 <> 0 Then
                    col.Item("77").Total = col.Item("77").Cap2
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try

    End Function
    '3.1.22
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            ' The single-value copy used by the other captured concepts, applied to concept 85.
            If col.Item("85").Capturado Then col.Item("85").Total = col.Item("85").Cap1

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    '3.1.22
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("86").Capturado Then col.Item("86").Total = col.Item("86").Cap1

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            ' Concept 87 follows the same captured-only copy, with no period or worker data
            ' involved.
            If col.Item("87").Capturado Then col.Item("87").Total = col.Item("87").Cap1

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    '3.1.21
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            If col.Item("90").Capturado Then col.Item("90").Total = col.Item("90").Cap1

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '3.1.21
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            ' Concept 91 reads and writes its own code, independent of concept 90 above.
            If col.Item("91").Capturado Then col.Item("91").Total = col.Item("91").Cap1

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Dim ua As Double

        Try

            col = mCONCEPTOS

            ' In the nested With blocks, the leading-dot members .SecuenciaActual and .Clave bind
            ' to the inner mPERIODO. The worker's key is named explicitly through mTRABAJADOR.
            With mTRABAJADOR
                With mPERIODO
                    ' Cap1 is replaced on every run by the looked-up overdraft for this worker,
                    ' sequence and period, so any captured Cap1 for concept 99 is discarded.
                    col.Item("99").Cap1 = _
                    CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                End With
            End With

            ' Total mirrors the looked-up value, including zero when the lookup returns zero.
            col.Item("99").Total = col.Item("99").Cap1

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves the fractional part of the net pay plus the worker's previous adjustment out of the
    ''' net and into concept AJUS. Cash payments adjust TOTA; every other payment type adjusts CHEQ.
    ''' Example: TOTA 1234.56 with AJUSTE_anterior 0.30 gives 1234.86, so TOTA becomes 1234, AJUS
    ''' becomes 0.86, and DEDU grows by 0.86.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try

            col = mCONCEPTOS
            ' The payment type is trimmed and upper-cased, so "efectivo" with any casing or
            ' padding counts as cash. Any other text, including an empty string, takes the CHEQ
            ' branch.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim intTotalConAjuste As Integer
                ' Decimal.Truncate cuts toward zero, so a negative sum such as −5.7 becomes −5 and
                ' leaves AJUS at −0.7. Convert.ToInt32 throws for sums outside the Int32 range,
                ' and that exception ends in the message box.
                intTotalConAjuste = Convert.ToInt32(Decimal.Truncate(CDec(col.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                ' AJUS is the sum minus its whole part, so TOTA + AJUS after this step still
                ' equals the original TOTA plus the previous adjustment.
                col.Item("AJUS").Total = col.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - (intTotalConAjuste)
                col.Item("TOTA").Total = intTotalConAjuste
                ' The trimmed fraction is booked as a deduction, so the removed amount remains
                ' accounted for in DEDU.
                col.Item("DEDU").Total += col.Item("AJUS").Total
            Else
                Dim intTotalConAjuste As Integer
                ' Same truncation as the cash branch, applied to the CHEQ total for non-cash
                ' payments.
                intTotalConAjuste = Convert.ToInt32(Decimal.Truncate(CDec(col.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                col.Item("AJUS").Total = col.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - (intTotalConAjuste)
                col.Item("CHEQ").Total = intTotalConAjuste
                col.Item("DEDU").Total += col.Item("AJUS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash payments only, TOTA is rounded to a whole amount, and the difference becomes
    ''' concept REDO, which is added to DEDU. Non-cash workers are left untouched. If TOTA is
    ''' already whole, for example after d_AJUS_AJUSTES_ has truncated it, REDO comes out as 0.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_CONCEPTO
        Dim col As CLS_COLLECTION_CONCEPTOS
        Dim REDO As Double
        Dim totalsinRedo As Double
        Try


            col = mCONCEPTOS

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                ' Math.Round with zero decimals uses the default to-even rule at midpoints.
                ' Examples: 1234.40 becomes 1234 with REDO 0.40; 1234.60 becomes 1235 with REDO
                ' −0.40, which lowers DEDU; 1234.5 becomes 1234, while 1235.5 becomes 1236.
                totalsinRedo = Math.Round(col.Item("TOTA").Total, 0)
                REDO = col.Item("TOTA").Total - totalsinRedo
                ' The difference is rounded to cents to drop binary floating-point residue from
                ' the subtraction before it is stored and added to DEDU.
                REDO = Math.Round(REDO, 2)
                col.Item("REDO").Total = REDO
                col.Item("TOTA").Total = totalsinRedo
                col.Item("DEDU").Total += col.Item("REDO").Total

            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

End Class
