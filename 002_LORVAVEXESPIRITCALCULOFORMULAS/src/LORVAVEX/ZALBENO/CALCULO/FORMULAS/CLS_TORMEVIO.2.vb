' Calculates payroll deduction totals for one worker in one period. Each method fills the Total of
' one concept code inside the shared concepts collection, which is changed in place; the functions
' assign no return value. Most methods copy Cap1 when the concept is marked Capturado. A few apply
' rules based on worker type, company, branch, category factor, period flags or the accumulated
' amounts in mANUALES, using values from the global gPARAMS02. Several methods read the Totals of
' other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those concepts must be calculated first.
' Exceptions are shown in a message box and swallowed, so calculation carries on with whatever
' Totals were already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports ZALBENO.PROCNASA
Imports System.Math
Imports ZALBENO.MINETRA
Imports ZALBENO.MINETRA.CONSTANTES
Imports System.Data.SqlClient
Imports ZALBENO.PROCNASA.BaseClass
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_TORMEVIO
        Implements I_FORMULARIO


        '56C	    Complemento Infonavit
        Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Capturado is not checked here. Total becomes the first non-zero value among Cap1,
            ' Cap2 and Cap3. For example, Cap1 0, Cap2 150 and Cap3 80 give 150.
            Try
                With mCONCEPTOS
                    If .Item("56C").Cap1 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap1
                    ElseIf .Item("56C").Cap2 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap2
                    ' If all three captures are zero, no branch runs and Total keeps the value it
                    ' had on entry instead of being set to zero.
                    ElseIf .Item("56C").Cap3 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap3
                    End If
                End With
            Catch ex As Exception
                ' Any exception is reported in a message box and not rethrown, so the caller
                ' cannot tell a failed concept from a zero one.
                MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
            End Try
        End Function


        '58	CUOTA_SINDICAL_
        Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS

                    Dim miTotal As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' A captured concept takes Cap1 as its amount and skips the formula. If it is
                    ' not captured and the worker type is not SAO, Total is left untouched.
                    If .Item("58").Capturado = True Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        If mTRABAJADOR.TipoTrabajador.Trim = "SAO" Then
                            ' Charges 3% of the daily salary for every paid day, counting payroll,
                            ' vacation and pending days. For example, 400 × 0.03 × (14 + 1 + 0) =
                            ' 180. DNOM, DVAC and DPEND must already hold their Totals.
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                        End If


                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
            End Try

        End Function

        '58A	SEGURO_VIDA_CROC_
        Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' A captured Cap1 overrides the fixed amount below, including for SAK workers.
                    If .Item("58A").Capturado = True Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        ' Only worker type "SAK" gets the fixed 34.5.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SAK" Then
                            .Item("58A").Total = 34.5
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
            End Try

        End Function


        '58B	OTROS_DESCUENTOS_SINDICAL_
        Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    With mTRABAJADOR
                        ' The deduction applies only to companies 009 and 012 with category factor
                        ' S. Every other worker leaves Total unchanged, even if the concept was
                        ' captured.
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58B").Capturado = True Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else

                                    ' At month end this tops up the monthly charge to exactly 5.
                                    ' For example, with 2.5 already accumulated it charges 2.5,
                                    ' and with 1 accumulated it charges 4. All other cases charge
                                    ' 2.5, including a month end where 5 or more has already
                                    ' accumulated. Because And does not short-circuit,
                                    ' mANUALES("58B") is read in every period.
                                    If mPERIODO.IsMesFin = True And mANUALES("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
                                    Else
                                        mCONCEPTOS.Item("58B").Total = 2.5
                                    End If

                                End If

                            End If

                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
            End Try
        End Function


        '59	COMEDOR_
        Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    Dim mTotal As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mLimite As Double = (mTotal * 2) * 1.2

                    ' Total is zeroed first, so a worker who matches no rule ends with 0 and not a
                    ' value left over from before.
                    .Item("59").Total = 0
                    If .Item("59").Capturado = True Then
                        ' Cap1 is taken as a ready amount. Cap2 is a count priced at
                        ' gPARAMS02.Alimentos, so Cap2 10 at 25 gives 250. Cap1 wins when both are
                        ' non-zero.
                        If .Item("59").Cap1 <> 0 Then
                            .Item("59").Total = .Item("59").Cap1
                        ElseIf .Item("59").Cap2 <> 0 Then
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0
                        End If

                    Else
                        ' Only the exact types CER, CJL and CAQ match. The cafeteria charge equals
                        ' the totals of concepts 40 and 41, which must be calculated before this
                        ' runs.
                        If mTRABAJADOR.TipoTrabajador.Trim = "CER" Or mTRABAJADOR.TipoTrabajador.Trim = "CJL" Or mTRABAJADOR.TipoTrabajador.Trim = "CAQ" Then
                            .Item("59").Total = .Item("40").Total + .Item("41").Total
                        End If
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
            End Try

        End Function


        '60A	SEGURO_VIDA_
        Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try


                With mCONCEPTOS
                    With mTRABAJADOR
                        ' Total is reset to 0, so only a captured amount or the rule below leaves
                        ' a non-zero value.
                        mCONCEPTOS.Item("60A").Total = 0
                        If mCONCEPTOS.Item("60A").Capturado = True Then
                            mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                        Else
                            ' Only workers with category factor S in company 005 and branch 005
                            ' get the global SeguroVidaSindicato amount. All others stay at 0.
                            If .CategoriaFactor.Trim = "S" Then
                                If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                    mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                                End If
                            End If
                        End If

                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
            End Try

        End Function

        '61	ANTICIPO_SUELDO_
        Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' This is always computed, with no Capturado check: daily salary times
                        ' Cap1 days plus the fixed amount in Cap2. For example, 300 × 2 + 100 =
                        ' 700. With both captures at zero, Total becomes 0.
                        .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                    End With
                End With



            Catch ex As Exception
                MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
            End Try

        End Function


        '63	PRES_CAJA_AHORRO_
        Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    ' Capture-only: Total is set to Cap1 only when the concept is marked captured.
                    ' Otherwise it keeps its value on entry, because nothing resets it here.
                    If .Item("63").Capturado = True Then
                        .Item("63").Total = .Item("63").Cap1
                    End If

                End With


            Catch ex As Exception
                MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
            End Try

        End Function

        '65	OTRAS_DEDUCCIONES_
        Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    ' Same capture-only rule. The worker and period arguments are accepted for a
                    ' uniform signature but are not read.
                    If .Item("65").Capturado = True Then
                        .Item("65").Total = .Item("65").Cap1
                    End If

                End With


            Catch ex As Exception
                MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
            End Try

        End Function


        '65A	GASTOS_FUNERALES_
        Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try

                With mCONCEPTOS
                    With mTRABAJADOR
                        ' A captured amount wins. Otherwise the fixed 5 goes only to category S
                        ' workers of company 001 whose type is not SMA; everyone else keeps the
                        ' prior Total. The mSALDOS argument is not used.
                        If mCONCEPTOS.Item("65A").Capturado = True Then
                            mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                        Else
                            If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                                mCONCEPTOS.Item("65A").Total = 5
                            End If
                        End If
                    End With
                End With


            Catch ex As Exception
                MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
            End Try

        End Function

        '65B	ANTICIPO_CAJA_CHICA_
        Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' The captured amount passes straight through. No cap, sign check or proration
                    ' by period is applied to Cap1.
                    If .Item("65B").Capturado = True Then
                        .Item("65B").Total = .Item("65B").Cap1
                    End If

                End With


            Catch ex As Exception
                MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
            End Try

        End Function


        '65C	DescuentoLlamadas_
        Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                With mCONCEPTOS
                    ' Only Cap1 counts. Values entered in Cap2 or Cap3 for this concept do not
                    ' affect its Total.
                    If .Item("65C").Capturado = True Then
                        .Item("65C").Total = .Item("65C").Cap1
                    End If

                End With


            Catch ex As Exception
                MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
            End Try

        End Function

        '65F	ReposicionTarjeta_
        Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' When the concept is not captured nothing is written, so any Total already
                    ' set on this concept persists.
                    If .Item("65F").Capturado = True Then
                        .Item("65F").Total = .Item("65F").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
            End Try

        End Function

        '66	SEGURO_VIVIENDA_
        Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try


                With mCONCEPTOS
                    ' The housing insurance is charged only when concept 56 has a non-zero Total,
                    ' so concept 56 must be calculated first. Otherwise Total is forced to 0
                    ' below.
                    If mCONCEPTOS.Item("56").Total <> 0 Then
                        If .Item("66").Capturado = True Then
                            ' For a captured concept, the first non-zero capture wins. When all
                            ' three are zero, the Else branch writes Cap1, which is 0.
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

                            'Calculat si se paga o no el seguro 
                            '1 Revisar el importe el seguro
                            '2 Checar los pagos realizados en el 
                            '3 Calcular los periodos bimestrales y dividir el importe de seguro entre este numero 
                            '4 Verificar que sea el ultimo periodo y se pague la diferencia
                            If mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                ' While the bimonthly accumulation is still below the yearly
                                ' policy amount, the policy is spread evenly over the periods of
                                ' the bimester, and the last period pays whatever remains. For
                                ' example, with a policy of 120 and 4 periods, each period pays
                                ' 30. At bimester end with 100 accumulated, the charge is 20.
                                If mPERIODO.IsBimestreFin = True Then
                                    'Pago el Importe de La diferencia
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                                Else
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre

                                End If
                            Else
                                ' Once the accumulation reaches or exceeds the policy amount,
                                ' nothing more is charged.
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


        '67	HABITACION_
        Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    ' Unlike concept 66, this concept does not depend on concept 56. Cap1 is
                    ' copied whenever Capturado is True.
                    If .Item("67").Capturado = True Then
                        .Item("67").Total = .Item("67").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
            End Try
        End Function


        '68	RESPONSABILIDADES_
        Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    ' Reads no other concept, so its place in the calculation order does not
                    ' affect the result.
                    If .Item("68").Capturado = True Then
                        .Item("68").Total = .Item("68").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
            End Try
        End Function


        '68A	DESCUENTO_DENTISTA_
        Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    ' Neither worker nor period data is consulted. A non-captured concept keeps
                    ' its existing Total.
                    If .Item("68A").Capturado = True Then
                        .Item("68A").Total = .Item("68A").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
            End Try
        End Function


        '69	DESCUENTO_TIENDA_
        Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                With mCONCEPTOS
                    ' Capture-only. A Cap1 of zero still overwrites any earlier Total with 0 when
                    ' the concept is captured.
                    If .Item("69").Capturado = True Then
                        .Item("69").Total = .Item("69").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
            End Try
        End Function



        '70	SEGURO_AUTOMOVIL_
        Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS
                    ' The captured Cap1 is taken as the full amount for this period, with no
                    ' division across periods.
                    If .Item("70").Capturado = True Then
                        .Item("70").Total = .Item("70").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
            End Try
        End Function

        '71D	DESCUENTO_CALZADO_
        Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try


                With mCONCEPTOS
                    ' Same capture-only copy. When the concept is not captured, the Total is
                    ' neither cleared nor recalculated.
                    If .Item("71D").Capturado = True Then
                        .Item("71D").Total = .Item("71D").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
            End Try
        End Function



        '72	FUNCIONARIOS_EMPLEADOS_
        Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try


                With mCONCEPTOS
                    ' Copies the captured Cap1. Cap2 and Cap3 are ignored.
                    If .Item("72").Capturado = True Then
                        .Item("72").Total = .Item("72").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
            End Try
        End Function



        '73	CUOTA_REPOSICION_EQ_
        Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    ' A deduction driven only by capture. The worker's company, type and category
                    ' do not change the outcome.
                    If .Item("73").Capturado = True Then
                        .Item("73").Total = .Item("73").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
            End Try
        End Function


        '74	UNIFORMES_
        Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS
                    ' Capture-only. The amount is taken as entered, without checking it against
                    ' salary or other deductions.
                    If .Item("74").Capturado = True Then
                        .Item("74").Total = .Item("74").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
            End Try
        End Function


        '75	DESCUENTOS_COMEDOR_
        Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try


                With mCONCEPTOS
                    ' This concept does not look at concept 59 or concepts 40 and 41. It only
                    ' copies the captured Cap1.
                    If .Item("75").Capturado = True Then
                        .Item("75").Total = .Item("75").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
            End Try
        End Function


        '77	CUOTA_SINDICAL_MUSICOS_
        Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try


                With mCONCEPTOS
                    With mTRABAJADOR

                        ' A captured Cap1 takes precedence over the musicians' formula.
                        If mCONCEPTOS.Item("77").Capturado = True Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                        Else
                            ' Applies to worker types whose first two characters are SM. Companies
                            ' 001 and 002 pay 5% of the daily salary per payroll day, so 500 ×
                            ' 0.05 × 14 gives 350; DNOM must already be calculated. Company 004
                            ' pays a fixed 284. Other companies leave Total unchanged.
                            If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                                If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                    mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                                End If

                                If .ClaveCompania.Trim = "004" Then
                                    mCONCEPTOS.Item("77").Total = 284

                                End If

                            End If
                        End If

                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
            End Try
        End Function


        '78	ESTACIONAMIENTO_
        Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try


                With mCONCEPTOS
                    ' Capture-only. The period argument is ignored, so the same captured amount
                    ' applies in any period.
                    If .Item("78").Capturado = True Then
                        .Item("78").Total = .Item("78").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
            End Try
        End Function

        '78A	PAGO_BOLETOS_AVION_
        Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try


                With mCONCEPTOS
                    ' Copies the captured Cap1 unchanged. When the concept is not captured, the
                    ' existing Total stays.
                    If .Item("78A").Capturado = True Then
                        .Item("78A").Total = .Item("78A").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
            End Try
        End Function


        '79	AGUINALDO_SINDICATO_
        Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                With mCONCEPTOS
                    ' Only the captured amount is used. No accumulated or period-end logic
                    ' applies, unlike concepts 58B and 66.
                    If .Item("79").Capturado = True Then
                        .Item("79").Total = .Item("79").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
            End Try
        End Function


        '80	AYUDA_PRO_FAMILIAR_
        Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try


                With mCONCEPTOS
                    ' Capture-only copy of Cap1. No rule for worker type or company applies.
                    If .Item("80").Capturado = True Then
                        .Item("80").Total = .Item("80").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
            End Try
        End Function


        '81	MULTA_SINDICAL_
        Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try


                With mCONCEPTOS
                    ' The captured amount is copied as is. A non-captured concept keeps whatever
                    ' Total it already holds.
                    If .Item("81").Capturado = True Then
                        .Item("81").Total = .Item("81").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
            End Try
        End Function


        '82	GASTOS_MEDICOS_MENORES_
        Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try


                With mCONCEPTOS
                    ' Like every capture-only concept in this class, it writes Total only when
                    ' Capturado is True and reads no other concept.
                    If .Item("82").Capturado = True Then
                        .Item("82").Total = .Item("82").Cap1
                    End If
                End With


            Catch ex As Exception
                MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
            End Try
        End Function


    End Class


End Namespace
