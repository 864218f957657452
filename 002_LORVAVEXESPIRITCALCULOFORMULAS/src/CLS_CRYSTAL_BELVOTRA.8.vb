' Computes payroll deduction amounts, one method per concept code, and writes each result into
' that concept's Total within the collection passed in. Each method reads the concept's captured
' inputs (Capturado, Cap1 to Cap3), worker attributes such as category, company, branch and daily
' wage, period flags, annual accumulations, and global parameters in gPARAMS02. Several methods
' read totals that other concepts must already hold (DVIG, DPEND, DAUS, DNOM, 40, 41 and 56), so
' those concepts have to be calculated first. The methods return no value and communicate only
' through the collections. Any exception is caught inside the method and shown in a message box,
' and Total keeps whatever value it had when the error occurred.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO


#Region "---- DEDUCCIONES ----"

    ''' <summary>
    ''' Uses the first non-zero value among Cap1, Cap2 and Cap3 as the total, checked in that order,
    ''' without looking at Capturado. For example, Cap1 0, Cap2 120 and Cap3 80 give 120. If all
    ''' three are zero, no branch runs and Total keeps its previous value.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    ''' <summary>
    ''' Works out the union fee. A captured amount takes priority. Otherwise the worker may get the
    ''' fixed parameter amount, or 3% of daily wage over the days worked for category S. Workers who
    ''' match none of these branches keep their previous Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                          , ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Days basis for the percentage branch. It is filled only in the third branch.
            Dim lDIAS_BASE_CALCULO As Double
            Dim lSalarioMinimoZona As Double
            With mCONCEPTOS

                With mPERIODO

                    With mTRABAJADOR
                        lSalarioMinimoZona = gPARAMS02.SalarioMinimoZona

                        ' A captured concept always uses Cap1, even when Cap1 is zero.
                        If mCONCEPTOS.Item("58").Capturado = True Then

                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1

                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then

                            ' And binds tighter than Or in the condition above, so it reads as
                            ' (category S, a non-zero fixed amount and a company outside 001, 002,
                            ' 003, 004, 006 and 012) Or (company 005 with a branch other than
                            ' 005). A company 005 worker outside branch 005 therefore gets
                            ' CuotaSindicalMonto whatever the category, and even when that
                            ' parameter is zero.
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                            ' Example: DVIG 15, DPEND 0 and DAUS 2 give 13 days, so a daily wage
                            ' of 300 yields 300 × 0.03 × 13 = 117. If DAUS is larger than DVIG
                            ' plus DPEND, the fee comes out negative.
                            lDIAS_BASE_CALCULO = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total) - mCONCEPTOS.Item("DAUS").Total

                            ' : : : : : Cuota Sindical de todos 'S'

                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * lDIAS_BASE_CALCULO

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to category S workers in companies 009 and 012. They pay 34.5 per period, and
    ''' the month-end period tops the monthly accumulation up to 69. All other workers keep their
    ''' previous Total.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                With mANUALES

                    With mPERIODO

                        With mTRABAJADOR

                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then

                                    If mCONCEPTOS.Item("58A").Capturado = True Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    ElseIf mPERIODO.IsMesFin = True And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    Else
                                        ' Covers periods that are not month end, and also month
                                        ' end when the monthly accumulation is already 69 or more.
                                        ' In that second case 34.5 is still charged.
                                        mCONCEPTOS.Item("58A").Total = 34.5
                                    End If

                                End If
                            End If

                        End With


                    End With

                End With

            End With


        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same pattern as 58A, applied to concept 58B with a per-period amount of 2.5 and
    ''' a monthly target of 5. It is limited to category S workers in companies 009 and 012.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                With mANUALES

                    With mPERIODO

                        With mTRABAJADOR

                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then

                                    If mCONCEPTOS.Item("58B").Capturado = True Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    ElseIf mPERIODO.IsMesFin = True And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                    Else
                                        mCONCEPTOS.Item("58B").Total = 2.5
                                    End If

                                End If
                            End If

                        End With


                    End With

                End With

            End With


        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the dining-room deduction. Captured input takes priority: Cap1 is used as an
    ''' amount, or else Cap2 is multiplied by the Alimentos parameter. Without capture, only
    ''' category C workers are charged, and their charge is the sum of concepts 40 and 41.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           )
        Try

            Dim lSALARIO_MINIMO_50 As Double

            With mPERIODO

                With mCONCEPTOS


                    Dim dSalarioMinimo As Double
                    dSalarioMinimo = gPARAMS02.SalarioMinimoDf
                    lSALARIO_MINIMO_50 = dSalarioMinimo * 2 * 1.2
                    ' Resetting to zero first means that a captured concept with both Cap1 and
                    ' Cap2 at zero, or a non-captured worker outside category C, ends at 0 rather
                    ' than keeping an earlier value.
                    .Item("59").Total = 0
                    If .Item("59").Capturado = True Then
                        If .Item("59").Cap1 <> 0 Then
                            .Item("59").Total = .Item("59").Cap1
                        ElseIf .Item("59").Cap2 <> 0 Then
                            ' Cap2 acts as a quantity. For example, Cap2 3 with Alimentos 40 gives
                            ' 120.
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0
                        End If

                    Else

                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                            ' Concepts 40 and 41 must already have their totals for this period,
                            ' or the sum uses whatever they hold.
                            .Item("59").Total = .Item("40").Total + .Item("41").Total

                        End If

                    End If

                End With


            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the union life insurance. The total is reset to 0, then set from Cap1 when
    ''' captured. Otherwise it takes the SeguroVidaSindicato parameter, but only for category S
    ''' workers in company 005, branch 005.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    .Item("60A").Total = 0

                    If .Item("60A").Capturado Then

                        .Item("60A").Total = .Item("60A").Cap1

                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                            ' This company and branch pair is the one that the second branch of
                            ' d_58_CUOTA_SINDICAL_ sends to the fixed amount only when the branch
                            ' differs from 005.
                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                                .Item("60A").Total = gPARAMS02.SeguroVidaSindicato

                            End If

                        End If

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always computes the total, ignoring Capturado: daily wage times Cap1, plus Cap2. For
    ''' example, wage 300 with Cap1 2 and Cap2 100 gives 700. With both inputs at zero the total is
    ''' overwritten with 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured-only concept: Total is set from Cap1 when Capturado is true and otherwise left
    ''' unchanged. The same pattern repeats for most of the concepts that follow.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Charges Cap1 when captured. Otherwise, category S workers of company 001 whose worker type
    ''' is not SMA get a fixed 5. Anyone else keeps their previous Total.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("65A").Capturado Then
                        .Item("65A").Total = .Item("65A").Cap1
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                        .Item("65A").Total = 5 ' 150 / 30

                    End If
                End With


            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured-only, like concept 63. Cap1 becomes the total, and nothing is written when the
    ''' concept is not captured.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Captured-only, like concept 63. A non-captured concept keeps its prior Total.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Works out the housing insurance. It is charged only while concept 56 has a non-zero total
    ''' this period, so concept 56 must be calculated before this one. Otherwise the total is forced
    ''' to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES

                        With mCONCEPTOS


                            If mCONCEPTOS.Item("56").Total <> 0 Then

                                ' With capture, the first non-zero Cap value is used, checked from
                                ' Cap1 to Cap3. If all are zero, the final branch assigns Cap1,
                                ' which is 0.
                                If .Item("66").Capturado Then
                                    If .Item("66").Cap1 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap1
                                    ElseIf .Item("66").Cap2 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap2
                                    ElseIf .Item("66").Cap3 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap3
                                    Else
                                        .Item("66").Total = .Item("66").Cap1
                                    End If
                                Else
                                    ' Without capture, the bimonthly policy amount is spread over
                                    ' the periods of the bimester, and the last period charges the
                                    ' remainder. Once the accumulation reaches the policy amount,
                                    ' nothing more is charged.
                                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                        If mPERIODO.IsBimestreFin = True Then
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        Else
                                            ' Example: a policy of 30 over 4 periods gives 7.5 per
                                            ' period. At bimester end with 22.5 accumulated, the
                                            ' line above charges 30 − 22.5 = 7.5.
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                        End If
                                    Else
                                        .Item("66").Total = 0

                                    End If

                                End If
                            Else
                                .Item("66").Total = 0
                            End If
                        End With
                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured-only, like concept 63. Cap1 is copied into the total.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Captured-only, like concept 63.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Captured-only, like concept 63.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


    ''' <summary>
    ''' Captured-only, like concept 63.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Captured-only, like concept 63.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-only, like concept 63.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Captured-only, like concept 63.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Captured-only, like concept 63.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-only, like concept 63.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-only, like concept 63.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Works out the musicians' union fee. Cap1 is used when captured. Otherwise it applies only to
    ''' worker types whose trimmed value starts with SM, and the amount depends on the company.
    ''' Other companies and types keep their previous Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    ElseIf Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' Five percent of daily wage times the DNOM total. For example, 300 ×
                            ' 0.05 × 15 = 225. DNOM must already be calculated.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If

                        If .ClaveCompania.Trim = "004" Then
                            ' Company 004 pays a fixed 284 per period, with no dependence on wage
                            ' or days.
                            mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured-only, like concept 63.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-only, like concept 63.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-only, like concept 63. A non-captured concept keeps its previous Total.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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


#End Region




End Class
