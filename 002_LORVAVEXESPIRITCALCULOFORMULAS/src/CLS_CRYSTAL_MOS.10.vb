' Deduction formulas for a payroll run, each of which looks up one or more concepts by key in the
' collection passed in and writes that concept's Total in place. The caller sees results only
' through those shared concept objects: the functions have no As clause and no Return, so each
' returns Nothing as Object. Most formulas copy the captured amount Cap1 into Total. A few compute
' Total from worker, period, annual accumulations or global parameters. Because some formulas read
' Totals that other concepts produce ("56", "DNOM", "TOTA", "CHEQ", "DEDU"), those concepts must
' be computed before these run. Every failure is shown in a message box and then swallowed.
Option Strict Off
Option Explicit On
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

#Region "FORMULAS"

#Region "FORMULAS ESTANDARD TRABAJADOR"

#Region "Deducciones"

    ''' <summary>
    ''' Computes concept "66", but only when concept "56" already has a nonzero Total. A captured
    ''' entry takes priority. Otherwise the value is derived from the global policy amount
    ''' gPARAMS02.PolizaSeguroInfonavit and the bimonthly amount accumulated in mANUALES.
    ''' mTRABAJADOR is copied to a local but never read.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODO_ As CLS_PERIODO
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS
            mANUALES_ = mANUALES
            ' A zero Total on "56" forces "66" to zero, even when an amount was captured, so "56"
            ' must be calculated first.
            If mCONCEPTOS_.ITEM("56").Total <> 0 Then
                If mCONCEPTOS_.ITEM("66").Capturado = True Then

                    ' Cap1, Cap2 and Cap3 are tried in that order, and the first nonzero one wins.
                    ' With Cap1 = 0, Cap2 = 120 and Cap3 = 90, Total becomes 120.
                    If mCONCEPTOS_.ITEM("66").Cap1 <> 0 Then
                        mCONCEPTOS_.ITEM("66").Total = mCONCEPTOS_.ITEM("66").Cap1
                    ElseIf mCONCEPTOS_.ITEM("66").Cap2 <> 0 Then
                        mCONCEPTOS_.ITEM("66").Total = mCONCEPTOS_.ITEM("66").Cap2
                    ElseIf mCONCEPTOS_.ITEM("66").Cap3 <> 0 Then
                        mCONCEPTOS_.ITEM("66").Total = mCONCEPTOS_.ITEM("66").Cap3
                    Else
                        ' This branch runs only when all three captures are zero, so Total ends up
                        ' as zero.
                        mCONCEPTOS_.ITEM("66").Total = mCONCEPTOS_.ITEM("66").Cap1
                    End If

                Else
                    ' Once the bimonthly accumulation reaches the policy amount, nothing more is
                    ' charged in the bimester.
                    If mANUALES_.ITEM("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If mPERIODO_.IsBimestreFin Then
                            ' On the closing period of the bimester, only the remainder is
                            ' charged, so the bimester's sum lands exactly on the policy amount.
                            ' This also absorbs rounding from the per-period split and catches up
                            ' any skipped periods. With a policy of 15 and 11.25 accumulated,
                            ' Total = 3.75. With 7.5 accumulated, Total = 7.5.
                            mCONCEPTOS_.ITEM("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES_.ITEM("66").AcumuladoBimestral
                        Else
                            ' In every other period the policy amount is split evenly. A policy of
                            ' 15 over 4 periods gives 3.75 per period.
                            mCONCEPTOS_.ITEM("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO_.PeriodosBimestre
                        End If
                    Else
                        mCONCEPTOS_.ITEM("66").Total = 0
                    End If
                End If
            Else
                mCONCEPTOS_.ITEM("66").Total = 0
            End If
        Catch ex As Exception
            ' Exceptions such as a missing key in either collection are only displayed, and Total
            ' keeps whatever value it had before the call.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shared pattern for the simple deductions: when the concept is flagged Capturado, Total
    ''' becomes Cap1. When it is not captured, Total is left untouched rather than reset to zero, so
    ''' any earlier value survives.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("67").Capturado Then
                mCONCEPTOS_.ITEM("67").Total = mCONCEPTOS_.ITEM("67").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("68").Capturado Then
                mCONCEPTOS_.ITEM("68").Total = mCONCEPTOS_.ITEM("68").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("68A").Capturado Then
                mCONCEPTOS_.ITEM("68A").Total = mCONCEPTOS_.ITEM("68A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same key "69" that d_69_NotasConsumo_ writes, so whichever of the two runs last
    ''' determines the Total.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("69").Capturado Then
                mCONCEPTOS_.ITEM("69").Total = mCONCEPTOS_.ITEM("69").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("70").Capturado Then
                mCONCEPTOS_.ITEM("70").Total = mCONCEPTOS_.ITEM("70").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function



    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("71D").Capturado Then
                mCONCEPTOS_.ITEM("71D").Total = mCONCEPTOS_.ITEM("71D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("72").Capturado Then
                mCONCEPTOS_.ITEM("72").Total = mCONCEPTOS_.ITEM("72").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same key "73" that d_73_CuotaEMME_ writes, so if both run, the later call's
    ''' result stands.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("73").Capturado Then
                mCONCEPTOS_.ITEM("73").Total = mCONCEPTOS_.ITEM("73").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("74").Capturado Then
                mCONCEPTOS_.ITEM("74").Total = mCONCEPTOS_.ITEM("74").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("75").Capturado Then
                mCONCEPTOS_.ITEM("75").Total = mCONCEPTOS_.ITEM("75").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 always wins. Otherwise the dues are derived only for workers whose type
    ''' starts with "SM" and whose company key is "001", "002" or "004". Every other worker keeps
    ''' the existing Total. Key "77" is also written by d_77_HrsNoLaboradas_ with different logic.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            If mCONCEPTOS_.ITEM("77").Capturado = True Then
                mCONCEPTOS_.ITEM("77").Total = mCONCEPTOS_.ITEM("77").Cap1
            Else
                ' Mid takes the first two characters of the trimmed type. A shorter type yields
                ' fewer characters and simply fails the comparison. A Nothing type throws on Trim,
                ' and that exception ends up in the catch below.
                If Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    If mTRABAJADOR_.ClaveCompania.Trim = "001" Or mTRABAJADOR_.ClaveCompania.Trim = "002" Then
                        ' The amount is 5% of the daily salary times the Total of "DNOM", so
                        ' "DNOM" must already be computed. With SueldoDiario 400 and DNOM 7, Total
                        ' = 400 * 0.05 * 7 = 140.
                        mCONCEPTOS_.ITEM("77").Total = mTRABAJADOR_.SueldoDiario * 0.05 * mCONCEPTOS_.ITEM("DNOM").Total
                    End If
                    ' This is a separate If rather than ElseIf, but the company keys are mutually
                    ' exclusive, so at most one of the two assignments applies. For "004" the
                    ' amount is the fixed 284, regardless of salary or days.
                    If mTRABAJADOR_.ClaveCompania.Trim = "004" Then
                        mCONCEPTOS_.ITEM("77").Total = 284
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the captured-only pattern: with Capturado false, the "78" Total keeps its prior
    ''' value.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("78").Capturado Then
                mCONCEPTOS_.ITEM("78").Total = mCONCEPTOS_.ITEM("78").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-only. The Total of "78A" is exactly the user's Cap1, including zero or negative
    ''' entries.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("78A").Capturado Then
                mCONCEPTOS_.ITEM("78A").Total = mCONCEPTOS_.ITEM("78A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1 into the "79" Total. No limits are applied.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("79").Capturado Then
                mCONCEPTOS_.ITEM("79").Total = mCONCEPTOS_.ITEM("79").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("80").Capturado Then
                mCONCEPTOS_.ITEM("80").Total = mCONCEPTOS_.ITEM("80").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only. As with the other keys, a missing "81" entry raises an exception that is
    ''' reported and swallowed.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("81").Capturado Then
                mCONCEPTOS_.ITEM("81").Total = mCONCEPTOS_.ITEM("81").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("82").Capturado Then
                mCONCEPTOS_.ITEM("82").Total = mCONCEPTOS_.ITEM("82").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("83").Capturado Then
                mCONCEPTOS_.ITEM("83").Total = mCONCEPTOS_.ITEM("83").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("84").Capturado Then
                mCONCEPTOS_.ITEM("84").Total = mCONCEPTOS_.ITEM("84").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-only copy for key "84A". The key is a string, so "84A" and "84" are distinct
    ''' concepts.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("84A").Capturado Then
                mCONCEPTOS_.ITEM("84A").Total = mCONCEPTOS_.ITEM("84A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares key "69" with d_69_DESCUENTO_TIENDA_. Both copy Cap1 only when captured, so they
    ''' produce the same Total under the same inputs.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("69").Capturado Then
                mCONCEPTOS_.ITEM("69").Total = mCONCEPTOS_.ITEM("69").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares key "73" with d_73_CUOTA_REPOSICION_EQ_ and applies the identical captured-only rule.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("73").Capturado Then
                mCONCEPTOS_.ITEM("73").Total = mCONCEPTOS_.ITEM("73").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike most formulas here, this one first resets "77" to zero, so an uncaptured concept
    ''' always ends with Total 0. Cap1 is read as hours and charged at the daily salary divided by
    ''' 8. A nonzero Cap2 then overrides that with a fixed amount.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_.ITEM("77").Total = 0
            If mCONCEPTOS_.ITEM("77").Capturado Then
                If mCONCEPTOS_.ITEM("77").Cap1 <> 0 Then
                    ' Hourly rate times hours: with SueldoDiario 400 and Cap1 3, Total = 400 / 8 *
                    ' 3 = 150.
                    mCONCEPTOS_.ITEM("77").Total = mTRABAJADOR_.SueldoDiario / 8 * mCONCEPTOS_.ITEM("77").Cap1
                End If
                ' Checked after Cap1, so when both are nonzero Cap2 replaces the hours-based
                ' amount. With Cap1 3 and Cap2 200, Total = 200.
                If mCONCEPTOS_.ITEM("77").Cap2 <> 0 Then
                    mCONCEPTOS_.ITEM("77").Total = mCONCEPTOS_.ITEM("77").Cap2
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured-only copy for "85". An uncaptured concept keeps its earlier Total.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("85").Capturado Then
                mCONCEPTOS_.ITEM("85").Total = mCONCEPTOS_.ITEM("85").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("86").Capturado Then
                mCONCEPTOS_.ITEM("86").Total = mCONCEPTOS_.ITEM("86").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy for "87". No check is made against salary or net pay.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("87").Capturado Then
                mCONCEPTOS_.ITEM("87").Total = mCONCEPTOS_.ITEM("87").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy for "90". d_91_DESC_ANTICIPO_NOMINA_ applies the same rule to key "91".
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("90").Capturado Then
                mCONCEPTOS_.ITEM("90").Total = mCONCEPTOS_.ITEM("90").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_.ITEM("91").Capturado Then
                mCONCEPTOS_.ITEM("91").Total = mCONCEPTOS_.ITEM("91").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always overwrites Cap1 of "99" with the amount returned by CLS_CONCEPTO.GetSobreGiro,
    ''' whether or not the concept was captured. The same value then becomes Total. The local ua is
    ''' declared but never read.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim ua As Double
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO
                    ' Inside the inner With, .SecuenciaActual and .Clave bind to mPERIODO, so the
                    ' worker's key has to be written out in full as mTRABAJADOR.Clave. The call
                    ' therefore receives the trimmed worker key, the period's current sequence and
                    ' the period key.
                    mCONCEPTOS_.ITEM("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                    mCONCEPTOS_.ITEM("99").Total = mCONCEPTOS_.ITEM("99").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Drops the fractional part of the net pay plus the worker's AJUSTE_anterior and books that
    ''' fraction as concept "AJUS". The net concept is "TOTA" for cash payment and "CHEQ" otherwise.
    ''' The fraction is also added to "DEDU", so deductions grow by exactly the amount the net
    ''' shrank.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared Integer, so with Option Strict Off the truncated Decimal is implicitly
        ' converted. A sum outside the Int32 range raises OverflowException, which the catch
        ' reports.
        Dim Total As Integer
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            ' The comparison is trimmed and upper-cased, so "efectivo " also selects the cash
            ' branch. Any other value, including an empty string, takes the "CHEQ" branch.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                ' Truncate moves toward zero. 1234.67 + 0.20 = 1234.87 gives 1234, and -5.3 gives
                ' -5, which leaves a negative adjustment of -0.3.
                Total = Truncate(CDec(mCONCEPTOS_.ITEM("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))

                ' This must run before TOTA is overwritten on the next line, because it uses the
                ' untruncated TOTA. From the example: 1234.67 + 0.20 - 1234 = 0.87.
                mCONCEPTOS_.ITEM("AJUS").Total = mCONCEPTOS_.ITEM("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - Total
                mCONCEPTOS_.ITEM("TOTA").Total = Total

                ' DEDU is increased by the same 0.87, so DEDU must already hold its final value
                ' before this formula runs.
                mCONCEPTOS_.ITEM("DEDU").Total = mCONCEPTOS_.ITEM("DEDU").Total + mCONCEPTOS_.ITEM("AJUS").Total
            Else
                Total = Truncate(CDec(mCONCEPTOS_.ITEM("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))

                ' Same arithmetic as the cash branch, applied to "CHEQ" and again computed before
                ' CHEQ is replaced.
                mCONCEPTOS_.ITEM("AJUS").Total = mCONCEPTOS_.ITEM("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - Total
                mCONCEPTOS_.ITEM("CHEQ").Total = Total
                mCONCEPTOS_.ITEM("DEDU").Total = mCONCEPTOS_.ITEM("DEDU").Total + mCONCEPTOS_.ITEM("AJUS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the cash net "TOTA" to whole units and books the difference as "REDO", adding it to
    ''' "DEDU". For non-cash workers nothing is touched, so REDO keeps its prior value. If
    ''' d_AJUS_AJUSTES_ has already truncated TOTA for the same worker, there is no fraction left
    ''' and REDO comes out as 0.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Redondeo As Double
        Dim Total As Double
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                ' Math.Round with zero decimals uses the library's default round-half-to-even. So
                ' 1234.67 becomes 1235, but 1234.50 becomes 1234 and 1235.50 becomes 1236.
                Total = Math.Round(mCONCEPTOS_.ITEM("TOTA").Total, 0)
                ' The difference is negative when rounding up. For 1234.67 it is 1234.67 - 1235 =
                ' -0.33, which lowers DEDU as the net rises.
                Redondeo = mCONCEPTOS_.ITEM("TOTA").Total - Total
                ' Rounding to cents strips binary floating-point residue from the subtraction,
                ' such as -0.32999999 becoming -0.33.
                Redondeo = Math.Round(Redondeo, 2)


                mCONCEPTOS_.ITEM("REDO").Total = Redondeo
                mCONCEPTOS_.ITEM("TOTA").Total = Total
                ' DEDU is read and rewritten here, so any later change to TOTA or DEDU by another
                ' formula would break the balance set here.
                mCONCEPTOS_.ITEM("DEDU").Total = mCONCEPTOS_.ITEM("DEDU").Total + mCONCEPTOS_.ITEM("REDO").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region


#End Region


#End Region

End Class
