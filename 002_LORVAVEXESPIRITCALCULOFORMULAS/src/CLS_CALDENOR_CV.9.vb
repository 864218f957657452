' Computes one worker's payroll deduction concepts. Each method writes the Total of an entry in
' the concepts collection, looked up by concept code. Most follow one pattern: when the entry is
' marked Capturado, Total is copied from Cap1; otherwise it is derived from the worker's company
' key, category factor, worker type, daily wage and branch, from period flags such as month or
' bimester start and end, from annual accumulations, and from the global gPARAMS02 parameters.
' Several methods read the Total of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must
' be calculated earlier in the run. Any exception is shown in a message box and swallowed, and no
' method sets a return value.
Option Strict Off
Option Explicit On

Imports System
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CALDENOR_CV
Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first nonzero capture among Cap1, Cap2 and Cap3 as the total. For example, Cap1 0
    ''' and Cap2 150 gives 150. When all three are zero, Total is not reset and keeps whatever value
    ''' it already had.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Chooses the daily UMA when the concept's AplicaUma is "SI" and the minimum wage
                ' otherwise. Only the company 012 branch below reads it, but it is computed for
                ' every call.
                Dim UMA As Double = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' A captured amount overrides every company rule below.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' In VB, And binds tighter than Or, so this reads as (factor "S" and a nonzero
                    ' CuotaSindicalMonto and company outside 001, 002, 003, 004, 006, 012) Or
                    ' (company 005 with branch other than 005). The second half therefore takes
                    ' the fixed amount whatever the factor or parameter value. And/Or do not
                    ' short-circuit, so every Trim call is evaluated.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                        And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") _
                        Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then

                        ' Charges the same fixed amount in every period.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        'Hay que capturarla
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                            ' Mid(...,1,2) takes the first two characters, so any worker type
                            ' starting with "SM" is excluded. Example: SueldoDiario 300 and DNOM 7
                            ' gives 300 × 0.03 × 7 = 63.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                            End If

                            ' Same base as company 001 at 2%. With SueldoDiario 300 and DNOM 7
                            ' that is 42.
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                ' The base also includes vacation and pending days, and there is
                                ' no worker-type exclusion. Example: 300 × 0.03 × (5 + 2 + 0) =
                                ' 63.
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                            End If

                            ' Company 004 excludes only the exact type "SMA", not the "SM" prefix,
                            ' and charges the fixed amount in the first period of the month.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' Charges at month end only when nothing has accumulated this month. A
                            ' month already charged at its start is therefore not charged twice.
                            ' If a period is both start and end of the month, both assignments set
                            ' the same value.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' For company 005, branch 005, the amount is charged only in the
                            ' period that closes the month.
                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                            End If

                            ' Half of the value chosen on the UMA line. For example, 100 gives 50.
                            ' When no company rule here matches, Total is left unchanged rather
                            ' than reset.
                            If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                .Item("58").Total = UMA / 2
                            End If

                        End If

                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies 009 and 012 with factor "S". For everyone else, Total is left
    ''' untouched.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then


                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' The monthly target is 69, charged as 34.5 per period. In the
                            ' month-end period it tops up to 69 instead. For example, with 34.5
                            ' accumulated it charges 34.5, and with 0 accumulated it charges 69.
                            ' With 69 or more accumulated, the condition fails and the else branch
                            ' charges 34.5.
                            If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            Else
                                .Item("58A").Total = 34.5
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same structure as concept 58A, restricted to companies 009 and 012 with factor "S", but with
    ''' a monthly target of 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            ' At month end it charges the remainder up to 5, otherwise 2.5 per
                            ' period. For example, with 2.5 accumulated the month-end charge is
                            ' 2.5, and with 0 accumulated it is 5.
                            If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            Else
                                .Item("58B").Total = 2.5
                            End If
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR2 As CLS_TRABAJADORc
            Dim mPERIODO2 As CLS_PERIODO

            mCONCEPTOS2 = mCONCEPTOS
            mTRABAJADOR2 = mTRABAJADOR
            mPERIODO2 = mPERIODO


            'UMA DIARIO $ 
            Dim UMA As Double = IIf(mCONCEPTOS2.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim IMSS As Double
            IMSS = UMA * 2.0 * 1.2

            ' Total is cleared first, so a worker who is not captured and not in category "C" ends
            ' with 0. This differs from the capture-only methods, which leave Total as is.
            mCONCEPTOS2.Item("59").Total = 0

            If mCONCEPTOS2.Item("59").Capturado Then
                ' Cap1 is a direct amount and takes priority over Cap2.
                If mCONCEPTOS2.Item("59").Cap1 <> 0 Then
                    mCONCEPTOS2.Item("59").Total = mCONCEPTOS2.Item("59").Cap1
                    'Aqui las deducciones en alimentos, por si no se tiene que descontar todo el imporet 59
                ElseIf mCONCEPTOS2.Item("59").Cap2 <> 0 Then
                    ' Cap2 is multiplied by the global Alimentos parameter. For example, Cap2 10
                    ' with Alimentos 25 gives 250.
                    mCONCEPTOS2.Item("59").Total = mCONCEPTOS2.Item("59").Cap2 * gPARAMS02.Alimentos
                Else
                    mCONCEPTOS2.Item("59").Total = 0
                End If
            Else
                ' For category "C", the deduction equals the sum of concepts 40 and 41, so both
                ' must already be calculated in this run.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mCONCEPTOS2.Item("59").Total = mCONCEPTOS2.Item("40").Total + mCONCEPTOS2.Item("41").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR2 As CLS_TRABAJADORc
            mCONCEPTOS2 = mCONCEPTOS
            mTRABAJADOR2 = mTRABAJADOR


            ' Cleared first, so only a capture or the branch rule below can leave a nonzero value.
            mCONCEPTOS2.Item("60A").Total = 0
            If mCONCEPTOS2.Item("60A").Capturado Then
                mCONCEPTOS2.Item("60A").Total = mCONCEPTOS2.Item("60A").Cap1
            Else
                If mTRABAJADOR2.CategoriaFactor.Trim = "S" Then
                    ' Only company 005 at branch 005 receives the union life-insurance parameter
                    ' amount.
                    If mTRABAJADOR2.ClaveCompania.Trim = "005" And mTRABAJADOR2.ClaveSucursal.Trim = "005" Then
                        mCONCEPTOS2.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR2 As CLS_TRABAJADORc

            mTRABAJADOR2 = mTRABAJADOR
            mCONCEPTOS2 = mCONCEPTOS
            ' Computed on every call with no Capturado check: Cap1 is multiplied by the daily wage
            ' and Cap2 is added on. Example: 300 × 2 + 100 = 700. Zero captures give 0.
            mCONCEPTOS2.Item("61").Total = mTRABAJADOR2.SueldoDiario * mCONCEPTOS2.Item("61").Cap1 + mCONCEPTOS2.Item("61").Cap2

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only concept: Total becomes Cap1 when Capturado, otherwise it keeps its previous
    ''' value. Concepts 65, 65B, 65C, 65F, 67, 68, 68A, 69, 70, 71D, 72, 73, 74 and 75 below behave
    ''' the same way.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    ' Worker type is compared against the exact string "SMA", so other types
                    ' starting with "SM" are still charged. The fixed charge is 5 per period for
                    ' factor "S" at company 001.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" _
                    And mTRABAJADOR.ClaveCompania.Trim = "001" _
                    And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" _
                    Then
                        .Item("65A").Total = 5
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function


    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charged only when concept 56 has a nonzero Total, so concept 56 must be calculated before
    ''' this one. Otherwise Total is set to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPERIODO2 As CLS_PERIODO
            Dim mTRABAJADOR2 As CLS_TRABAJADORc
            Dim mCONCEPTOS2, mANUALES2 As CLS_COLLECTION_CONCEPTOS

            mTRABAJADOR2 = mTRABAJADOR
            mPERIODO2 = mPERIODO
            mCONCEPTOS2 = mCONCEPTOS
            mANUALES2 = mANUALES

            'PARA INFONAVIT

            If mCONCEPTOS2.Item("56").Total <> 0 Then
                ' When captured, takes the first nonzero of Cap1, Cap2, Cap3. When all are zero,
                ' the final branch assigns Cap1, which is 0.
                If mCONCEPTOS2.Item("66").Capturado Then
                    If mCONCEPTOS2.Item("66").Cap1 <> 0 Then
                        mCONCEPTOS2.Item("66").Total = mCONCEPTOS2.Item("66").Cap1
                    ElseIf mCONCEPTOS2.Item("66").Cap2 <> 0 Then
                        mCONCEPTOS2.Item("66").Total = mCONCEPTOS2.Item("66").Cap2
                    ElseIf mCONCEPTOS2.Item("66").Cap3 <> 0 Then
                        mCONCEPTOS2.Item("66").Total = mCONCEPTOS2.Item("66").Cap3
                    Else
                        mCONCEPTOS2.Item("66").Total = mCONCEPTOS2.Item("66").Cap1
                    End If

                Else
                    ' Spreads the PolizaSeguroInfonavit premium over the periods of the bimester
                    ' and stops once the bimester's accumulation reaches it. A zero premium
                    ' therefore always yields 0.
                    If mANUALES2.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                        If mPERIODO2.IsBimestreFin Then
                            ' The closing period charges whatever is still owed. For example, a
                            ' premium of 30 with 22.5 accumulated charges 7.5, and with 15
                            ' accumulated it charges 15.
                            mCONCEPTOS2.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit - mANUALES2.Item("66").AcumuladoBimestral)

                        Else
                            ' Each other period charges an equal share. For example, 30 / 4
                            ' periods = 7.5.
                            mCONCEPTOS2.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / (mPERIODO2.PeriodosBimestre)
                        End If

                    Else
                        mCONCEPTOS2.Item("66").Total = 0
                    End If

                End If

            Else
                mCONCEPTOS2.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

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
    ''' Musician union dues, applied only to worker types whose first two characters are "SM", the
    ''' same prefix excluded from concept 58 at companies 001 and 002.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                Else
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Then
                            ' Example: SueldoDiario 300 and DNOM 7 gives 300 × 0.05 × 7 = 105.
                            .Item("77").Total = mTRABAJADOR.SueldoDiario * 0.05 * (.Item("DNOM").Total)
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "004" Then
                            ' Company 004 charges a flat 284 in every period. Other companies are
                            ' left unchanged.
                            .Item("77").Total = 284
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function




End Class
