' Computes payroll deduction totals for one worker by writing the Total of entries in mCONCEPTOS,
' a collection keyed by concept code. Each function either copies a captured amount (the Capturado
' flag and the Cap1, Cap2 and Cap3 fields) or applies rules built from the worker's company,
' branch, category and type, the period's month and bimester flags, the monthly and bimestral
' accumulations in mANUALES, and global parameters in gPARAMS02. Several rules read Totals of
' other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must be computed before these functions
' run. No function sets a return value, so each returns Nothing and its only effect is the Total
' it writes. When no branch assigns, the entry keeps whatever Total it already held.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.EXCEPCIONES
Imports LORVAVEX.DATOS.PROCNOM
Imports LORVAVEX.ESPIRIT.CALCULO.DA

Partial Public Class CLS_CALDENOR2_029 : Implements I_FORMULARIO

#Region "cia029"

    ''' <summary>
    ''' Takes the first nonzero capture, checking Cap1, then Cap2, then Cap3, without looking at
    ''' Capturado; for example, Cap1=0, Cap2=150 and Cap3=80 give 150. When all three are zero,
    ''' Total is not touched.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
            ' Any exception raised above is shown in a dialog and swallowed, so the calculation
            ' run goes on and Total keeps its earlier value; every function below handles errors
            ' the same way.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount wins outright. Otherwise the charge is either a flat CuotaSindicalMonto or
    ''' a company-specific formula. Workers whose type starts with "SM" in companies 029 and 002 get
    ''' nothing here and are charged by d_77 instead.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim LimiteAplicaDeduccion As Double

            ' IIf evaluates both parameters and returns an Object that is converted to Double.
            ' Only the company 012 rule reads this value.
            LimiteAplicaDeduccion = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("58").Capturado Then
                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
            Else
                ' VB And binds tighter than Or, and neither short-circuits, so every Trim call
                ' runs. The test reads (category S, nonzero monto, company outside
                ' 029/002/003/004/006/012) Or (company 005 with branch other than 005). The second
                ' alternative ignores category and monto: company 005, branch 001, category C
                ' still receives CuotaSindicalMonto.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And
                   (mTRABAJADOR.ClaveCompania.Trim <> "029" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And
                   mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or
                   (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                Else
                    ' These are separate If blocks, not ElseIf, so when more than one matches, the
                    ' last assignment stands. A category-S worker from an unlisted company reaches
                    ' this point only when CuotaSindicalMonto is 0, matches no block, and keeps
                    ' the prior Total.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                        ' Company 029 charges 3% of daily salary for each day in DNOM:
                        ' SueldoDiario 400 and DNOM 15 give 400*0.03*15 = 180.
                        If mTRABAJADOR.ClaveCompania.Trim = "029" And Mid$(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM" Then
                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                        End If

                        ' Same as 029 but at 2%: 400*0.02*15 = 120.
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid$(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM" Then
                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            ' Company 003 counts DNOM, DVAC and DPEND days together and has no
                            ' "SM" exclusion: 400*0.03*(10+3+2) = 180.
                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                        End If

                        ' Company 004 compares the whole trimmed type with "SMA", not just a
                        ' two-letter prefix, and charges the flat amount in the period that starts
                        ' the month.
                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ' At month end company 004 charges again only if the monthly accumulation
                        ' for 58 in mANUALES is zero. If the start-of-month charge was
                        ' accumulated, the month ends with a single charge.
                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ' Company 005 branch 005 is the only 005 case that reaches this branch,
                        ' and it is charged only in the period that ends the month.
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                            ' Half the daily limit chosen above: a UMA_Diario of 100 with
                            ' AplicaUma "SI" gives 50.
                            mCONCEPTOS.Item("58").Total = LimiteAplicaDeduccion / 2
                        End If

                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to category S in companies 009 and 012; any other worker keeps the prior Total.
    ''' Without a capture, each non-final period of the month charges 34.5, and the month-end period
    ''' charges whatever is still missing to reach 69.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' Month-end top-up from the monthly accumulation: with 34.5 already
                            ' charged it adds 34.5, with 0 charged (a skipped period) it adds 69,
                            ' and from 69 up it charges 0, so the result is never negative.
                            If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            ElseIf mPERIODO.IsMesFin Then
                                .Item("58A").Total = 0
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
    ''' Same scheme as d_58A with a monthly target of 5 and 2.5 per ordinary period. For example, an
    ''' accumulation of 2.5 at month end gives 2.5, an accumulation of 0 gives 5, and 5 or more
    ''' gives 0.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            ElseIf mPERIODO.IsMesFin Then
                                .Item("58B").Total = 0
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
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '  CLAVE               : 59
    '  NOMBRE              : COMEDOR EMPLEADOS
    '  OBJETIVO            : CALCULA EL DESCUENTO AL PERSONA POR CONCEPTO DE USO DE COMEDOR
    '  REGLAS
    '  1) SI TIENE UN MONTO CAPTURADO, PONER EL MONTO IGUAL
    '
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim LimiteAplicaDeduccion As Double

                LimiteAplicaDeduccion = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                Dim CuotaMaximaComedor As Double = LimiteAplicaDeduccion * 2 * 1.2

                ' Reset first, so a worker with no capture whose category is not C ends at 0
                ' instead of a stale value.
                .Item("59").Total = 0

                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is scaled by gPARAMS02.Alimentos: Cap2=4 with Alimentos=25 gives
                        ' 100. Cap2 is used only when Cap1 is zero.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Category C without a capture is charged the sum of concepts 40 and 41,
                        ' which must already hold their Totals for this period.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reset to 0, then a capture gives Cap1. Otherwise only category S workers in company 005
    ''' branch 005 receive gPARAMS02.SeguroVidaSindicato.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Computed on every call, whatever Capturado says: Cap1 counts daily salaries and
                ' Cap2 is added as an amount. SueldoDiario 400, Cap1=2 and Cap2=150 give 950, and
                ' with both captures at zero the Total is 0.
                .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2

            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through pattern shared by 63 and many functions below: a captured entry gets Cap1, and
    ''' an uncaptured entry keeps whatever Total it already had.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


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
    ''' <summary>
    ''' Same pass-through: Cap1 only when Capturado, otherwise no change.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture wins; otherwise category S workers in company 029 whose type is not exactly "SMA"
    ''' get a fixed 5, and everyone else keeps the prior Total.
    ''' </summary>
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                'gasto Funeral
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And
                       mTRABAJADOR.ClaveCompania.Trim = "029" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                        .Item("65A").Total = 5
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Charged only when concept 56 already has a nonzero Total, so 56 must be computed first;
    ''' otherwise 66 is forced to 0.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        ' A capture takes its first nonzero field among Cap1, Cap2 and Cap3, in
                        ' that order.
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' All three captures are zero here, so this assigns 0.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' Without a capture, PolizaSeguroInfonavit is spread across the bimester.
                        ' Once the bimestral accumulation reaches the policy amount, nothing more
                        ' is charged.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If mPERIODO.IsBimestreFin Then
                                ' The bimester-end period charges the remainder: a policy of 60
                                ' with 45 accumulated gives 15, and with only 30 accumulated (a
                                ' missed period) it gives 30.
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            Else
                                ' Ordinary periods charge an equal share: a policy of 60 with
                                ' PeriodosBimestre 4 gives 15 per period.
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

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
    ''' Pass-through of Cap1 when captured.
    ''' </summary>
    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
    ''' Covers workers whose trimmed type starts with "SM", the group d_58 leaves out for companies
    ''' 029 and 002. Without a capture, other types and other companies keep the prior Total.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                Else
                    If Mid$(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                        If mTRABAJADOR.ClaveCompania.Trim = "029" Or mTRABAJADOR.ClaveCompania.Trim = "002" Then
                            ' 5% of daily salary for each DNOM day: SueldoDiario 400 and DNOM 15
                            ' give 400*0.05*15 = 300.
                            .Item("77").Total = mTRABAJADOR.SueldoDiario * 0.05 * .Item("DNOM").Total
                        End If


                        If mTRABAJADOR.ClaveCompania.Trim = "004" Then
                            ' Company 004 gets a fixed 284 in every period. d_58 excludes only the
                            ' exact type "SMA" in 004, so any other "SM"-prefixed type there can
                            ' also be charged by d_58.
                            .Item("77").Total = 284
                        End If


                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
