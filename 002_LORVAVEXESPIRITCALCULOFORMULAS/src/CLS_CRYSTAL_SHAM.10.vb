' Computes payroll deduction totals, one method per deduction concept, each reading and writing
' entries of the concept collection passed in by key. Most methods follow the same precedence. A
' value captured by hand (the Capturado flag with Cap1, sometimes Cap2 or Cap3) wins. Only when
' nothing is captured does a rule set the Total, using the worker's category, company and branch
' keys, the period flags, the accumulations in mANUALES and the global parameters in gPARAMS02.
' Several rules read Totals of other concepts (DVIG, DPEND, DAUS, DNOM, 40, 41, 56), so those must
' already be computed for the same worker before these methods run. Every exception is caught and
' shown in a message box naming the formula, so the run continues and the concept keeps whatever
' Total it held when the failure occurred.
Imports LORVAVEX.ESPIRIT.TABLAS
Imports LORVAVEX.ESPIRIT.ESPIRIT
Imports vb = Microsoft.VisualBasic

Partial Public Class CLS_CRYSTAL_SHAM : Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as Total, in that order, without checking
    ''' Capturado: Cap1 0, Cap2 120, Cap3 80 gives 120. When all three are zero no branch runs and
    ''' Total keeps its previous value, since nothing resets it here.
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
    ''' <summary>
    ''' A captured Cap1 wins. Otherwise the deduction is either the fixed CuotaSindicalMonto
    ''' parameter or three percent of daily pay per day worked, chosen by category, company and
    ''' branch.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mSALARIO_MINIMO_ZONA As Double = gPARAMS02.SalarioMinimoZona
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf (mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012")) Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf (mTRABAJADOR.CategoriaFactor.Trim = "S") Then
                    ' Days are counted as DVIG plus DPEND minus DAUS, so these three concepts must
                    ' be calculated before this one.
                    Dim mSALARIO_VARIABLE As Double = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                    ' SueldoDiario 200 with DVIG 15, DPEND 0 and DAUS 1 gives 200 × 0.03 × 14 =
                    ' 84. Workers of other categories who match no branch keep their previous
                    ' Total.
                    .Item("58").Total = (mTRABAJADOR.SueldoDiario * (3 / 100)) * mSALARIO_VARIABLE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mS_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO_ActNomina As CLS_PERIODO = mPERIODO
                With mTRABAJADOR
                    ' Only category S workers of companies 009 and 012 are touched; for anyone
                    ' else Total is left unchanged.
                    If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                        If .CategoriaFactor.Trim = "S" Then
                            If mCONCEPTOS.Item("58A").Capturado Then
                                mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                            ElseIf mPERIODO_ActNomina.IsMesFin And mS_ANUALES.Item("58A").AcumuladoMensual < 69 Then
                                mCONCEPTOS.Item("58A").Total = 69 - mS_ANUALES.Item("58A").AcumuladoMensual
                            Else
                                ' Outside month end each period charges a flat 34.5, half of the
                                ' 69 monthly target.
                                mCONCEPTOS.Item("58A").Total = 34.5
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mS_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO_ActNomina As CLS_PERIODO = mPERIODO
                With mTRABAJADOR
                    ' Same company and category filter as concept 58A; anyone else keeps their
                    ' previous Total.
                    If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                        If .CategoriaFactor.Trim = "S" Then
                            If mCONCEPTOS.Item("58B").Capturado Then
                                mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                            ElseIf mPERIODO_ActNomina.IsMesFin And mS_ANUALES.Item("58B").AcumuladoMensual < 5 Then
                                mCONCEPTOS.Item("58B").Total = 5 - mS_ANUALES.Item("58B").AcumuladoMensual
                            Else
                                mCONCEPTOS.Item("58B").Total = 2.5
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim mPERIODO_ActNomina As CLS_PERIODO = mPERIODO
                Dim mSalarioMinDF As Double = gPARAMS02.SalarioMinimoDf
                Dim mMonto8hras As Double = mSalarioMinDF * 2 * 1.2

                ' Total is reset first, so an uncaptured worker who is not category C ends with
                ' zero rather than a stale value.
                .Item("59").Total = 0

                If .Item("59").Capturado Then
                    ' Among captured values Cap1 takes precedence as an amount. Cap2 is treated as
                    ' a count multiplied by the Alimentos parameter, so Cap2 3 with Alimentos 25
                    ' gives 75. A capture with both Cap1 and Cap2 at zero yields zero.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Uncaptured category C workers are charged the sum of the Totals of concepts
                    ' 40 and 41, which must be computed before this one.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim mTRABAJADOR_ActNomina As CLS_TRABAJADORc = mTRABAJADOR
                '----------------------------------------------------------------------------------

                .Item("60A").Total = 0
                ' With Total reset to zero just above, only a capture or the category S rule for
                ' company 005, branch 005, produces a nonzero value.
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else

                    If mTRABAJADOR_ActNomina.CategoriaFactor.Trim = "S" Then
                        If mTRABAJADOR_ActNomina.ClaveCompania.Trim = "005" And mTRABAJADOR_ActNomina.ClaveSucursal.Trim = "005" Then
                            ' The amount is the SeguroVidaSindicato parameter, the same for every
                            ' qualifying worker.
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' No Capturado check, so Total is recomputed on every call as Cap1 days of daily
                ' pay plus the fixed amount in Cap2. SueldoDiario 250, Cap1 2 and Cap2 100 give
                ' 600, and with both captures at zero the result is zero.
                mS_CONCEPTOS.Item("61").Total = (.SueldoDiario * mS_CONCEPTOS.Item("61").Cap1) + mS_CONCEPTOS.Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies a captured Cap1; without a capture this method leaves Total untouched.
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
                ' Pure pass-through of the captured Cap1; there is no computed default.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                Dim mTRABAJADOR_ActNomina As CLS_TRABAJADORc = mTRABAJADOR

                ' A captured Cap1 overrides the fixed charge below.
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    ' All three conditions must hold: category S, company 001, and a worker type
                    ' other than SMA. Otherwise Total is not reset and keeps its prior value.
                    If mTRABAJADOR_ActNomina.CategoriaFactor.Trim = "S" And _
                        mTRABAJADOR_ActNomina.ClaveCompania.Trim = "001" And _
                        mTRABAJADOR_ActNomina.TipoTrabajador.Trim <> "SMA" Then

                        .Item("65A").Total = CDbl(5)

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
                ' Only a capture sets Total; an uncaptured concept keeps whatever value it had
                ' before this call.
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
                ' Same capture-only rule; Cap2 and Cap3 are ignored here.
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
                ' Capture-only, like the other simple deductions in this class.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mPERIODO_ActNomina As CLS_PERIODO = mPERIODO
                Dim mS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPRIMA_INFONAVIT As Double = mS_CONCEPTOS.Item("56").Total
                ' No amount in concept 56 means no insurance: Total is forced to zero regardless
                ' of any capture, so concept 56 must be computed first.
                If Not mPRIMA_INFONAVIT = 0 Then
                    Dim mS_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                    If mS_CONCEPTOS.Item("66").Capturado Then
                        ' Captured values are tried as Cap1, Cap2, Cap3. If all are zero, the
                        ' final Else assigns Cap1, which is zero, so Total becomes 0.
                        If mS_CONCEPTOS.Item("66").Cap1 <> 0 Then
                            mS_CONCEPTOS.Item("66").Total = mS_CONCEPTOS.Item("66").Cap1
                        ElseIf mS_CONCEPTOS.Item("66").Cap2 <> 0 Then
                            mS_CONCEPTOS.Item("66").Total = mS_CONCEPTOS.Item("66").Cap2
                        ElseIf mS_CONCEPTOS.Item("66").Cap3 <> 0 Then
                            mS_CONCEPTOS.Item("66").Total = mS_CONCEPTOS.Item("66").Cap3
                        Else
                            mS_CONCEPTOS.Item("66").Total = mS_CONCEPTOS.Item("66").Cap1
                        End If
                    ElseIf mS_ANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        ' The last period charges only the remainder, so the bimester adds up
                        ' exactly to the policy amount: a policy of 100 with 75 accumulated gives
                        ' 25.
                        If mPERIODO_ActNomina.IsBimestreFin Then
                            'SI ES EL ULTIMO DEL BIMESTRE
                            mS_CONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mS_ANUALES.Item("66").AcumuladoBimestral
                        Else
                            ' Other periods charge an equal share: a policy of 100 over 4
                            ' PeriodosBimestre gives 25 each.
                            mS_CONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO_ActNomina.PeriodosBimestre
                        End If
                    Else
                        mS_CONCEPTOS.Item("66").Total = 0
                    End If
                Else
                    mS_CONCEPTOS.Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 becomes Total when Capturado is set.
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
                ' Capture-only; without a capture the Total is not reset here.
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
                ' Capture-only, with the same behavior as the other pass-through deductions.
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
                ' Capture-only; Total mirrors Cap1 when captured.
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
                ' Capture-only; nothing is computed when the flag is off.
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
                ' Capture-only; an uncaptured concept keeps its previous Total.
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
                ' Capture-only pass-through of Cap1.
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
                ' Capture-only; Cap1 is used as the amount as entered.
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
                ' Capture-only; no default amount exists for this concept.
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
                ' Capture-only; Total is not reset when nothing is captured.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                Else
                    ' Mid from position 1 for 2 characters is a prefix test, so any worker type
                    ' starting with SM, SMA included, qualifies.
                    If Mid(mTR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If mTR.ClaveCompania.Trim = "001" Or mTR.ClaveCompania.Trim = "002" Then
                            ' Companies 001 and 002 pay five percent of daily pay per DNOM day:
                            ' 300 × 0.05 × 15 = 225. DNOM must already be computed.
                            .Item("77").Total = mTR.SueldoDiario * 0.05 * .Item("DNOM").Total
                        End If
                        If mTR.ClaveCompania.Trim = "004" Then
                            ' Company 004 pays a fixed 284 per run. Other companies, and worker
                            ' types not starting with SM, keep their prior Total.
                            .Item("77").Total = 284
                        End If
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
                ' Capture-only pass-through of Cap1.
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
                ' Capture-only; without a capture Total keeps its previous value.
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
                ' Capture-only, like the other simple deductions; the captured Cap1 is the whole
                ' amount.
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
End Class
