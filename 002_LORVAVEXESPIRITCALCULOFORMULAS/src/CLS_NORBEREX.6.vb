' These are payroll formula methods for one worker and one period. They work on a concept
' collection keyed by code and leave any result in the concepts' Total (and related) fields rather
' than returning a value. Most deduction methods copy a captured amount into the total. The others
' derive values: day counts from worker data or an absence table, food vouchers with caps and an
' exempt/taxable split, a social-welfare sum, and a cash-or-check rounding step. Several methods
' read totals written by others, so the day concepts must be set before c_45_VALES_DESPENSA_, and
' TOTA or CHEQ before d_AJUS_AJUSTES_. Each method catches its own exceptions and shows them in a
' message box, so the run goes on after a failure.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.OBJETOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PROCESOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO

    ''' <summary>
    ''' The 65F total becomes the first non-zero of Cap1, Cap2 and Cap3; for example Cap1 0, Cap2
    ''' 150, Cap3 80 gives 150. When all three are zero the Total is not assigned, so it keeps
    ''' whatever it held before the call.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            Catch ex As Exception
                ' The exception is shown and swallowed, so the caller gets no signal and the
                ' concept keeps its previous total.
                MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' This uses the same first-non-zero rule as the 65F method, applied to 65G; with all capture
    ''' fields at zero the earlier Total stays in place.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' This uses the same first-non-zero rule for 65H; all zeros leave the Total unchanged.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' This acts only when 65I was captured. The total is then Cap1, or 0 when Cap1 is zero; Cap2
    ''' and Cap3 are never looked at. For a concept that was not captured, the Total is left as it
    ''' was, so a value set elsewhere survives.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        '29/07/2006 Empezando a programar las CxC con APO    
        With mCONCEPTOS
            Try
                ' Setting the total to 0 here, and not just skipping, means a capture with an
                ' empty Cap1 clears any value carried in from before.
                If .Item("65I").Capturado = True Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' This uses the same captured-only rule as 65I: Cap1 wins, a zero Cap1 forces 0, and without a
    ''' capture the Total is untouched.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        '29/07/2006 Empezando a programar las CxC con APOYOS

        With mCONCEPTOS
            Try
                If .Item("65J").Capturado = True Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' As the method's own comment says, a manual capture takes precedence. When 66 is captured,
    ''' Cap1 or 0 becomes the total; otherwise nothing here changes it.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Si fue CAPTURADO la preferencia al MANUAL

        With mCONCEPTOS
            Try
                If .Item("66").Capturado = True Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        .Item("66").Total = 0
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' The first non-zero capture field becomes the 66A total; all zeros leave it unchanged.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' This uses the same first-non-zero rule for 66B.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' This uses the same first-non-zero rule for 66C.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' The 67 total is the first non-zero of Cap1, Cap2 and Cap3, so the adjustment is entered by
    ''' hand; with nothing captured the previous total stays.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        'Ajustes de SUELDO NETO, para que el finiquito no me genere revacturas
        'Sin embargo el AJUS NOMINA, no siempre es cero, por este concepto 
        'se puede hacer la diferencia entre el sueldo neto mensual y lo pagado

        With mCONCEPTOS
            Try
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' This uses the same first-non-zero rule for 68.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' This uses the same first-non-zero rule for 67A.
    ''' </summary>
    Public Function d_67A_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                If .Item("67A").Cap1 <> 0 Then
                    .Item("67A").Total = .Item("67A").Cap1
                ElseIf .Item("67A").Cap2 <> 0 Then
                    .Item("67A").Total = .Item("67A").Cap2
                ElseIf .Item("67A").Cap3 <> 0 Then
                    .Item("67A").Total = .Item("67A").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_67A_OTRAS_DEDUCCIONES_ : " & ex.Message)
            End Try
        End With


    End Function
    ''' <summary>
    ''' This uses the same first-non-zero rule for 69.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
            End Try
        End With


    End Function
    ''' <summary>
    ''' The fractional part of the net pay, plus the adjustment carried from the worker's previous
    ''' run, moves into AJUS. TOTA is the base for cash payment and CHEQ for any other payment type.
    ''' The paid amount becomes a whole number, and the remainder is added to the deductions. TOTA
    ''' or CHEQ must already hold the final net before this runs.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                Dim mREDONDEO As Integer
                ' The payment type is compared after trimming and upper-casing, so " efectivo "
                ' also selects the cash branch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Decimal.Truncate drops decimals toward zero. For example, TOTA 1234.56 and a
                    ' previous adjustment of 0.30 give 1234.86, which truncates to 1234, leaving
                    ' AJUS 0.86. For a negative sum such as -0.4, the truncation is 0 and AJUS is
                    ' -0.4.
                    mREDONDEO = CInt(Decimal.Truncate(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - mREDONDEO
                    .Item("TOTA").Total = mREDONDEO
                    ' AJUS is added on top of the existing DEDU, so running this twice in one
                    ' calculation would add the remainder twice.
                    .Item("DEDU").Total += .Item("AJUS").Total

                Else
                    ' This is the same rounding applied to CHEQ. AJUS and DEDU change in the same
                    ' way as in the cash branch.
                    mREDONDEO = CInt(Decimal.Truncate(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - mREDONDEO
                    .Item("CHEQ").Total = mREDONDEO

                    .Item("DEDU").Total += .Item("AJUS").Total
                End If

            Catch ex As Exception
                MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
            End Try
        End With
    End Function

    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim ua, ub As Double
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Else
                End If

            Catch ex As Exception
                MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' This computes food vouchers (45). A captured amount is used when present; otherwise the
    ''' amount is derived from the daily wage, a percentage by worker type and the period's days. It
    ''' is then capped, truncated, paid only for one branch prefix, and split into exempt and
    ''' taxable parts that feed EX49, EXEN and PGR1.
    ''' </summary>
    Public Overridable Function c_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'ANTES DIAS_NETOS
        With mCONCEPTOS
            ' Net days add the DVIG, DVAC, DPEND and DICG totals, so those concepts must already
            ' be computed for this worker.
            Try
                'ICG
                Dim mDiasNetos As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total
                Dim mSalarioMinimo As Double
                Dim mLimiteGravado As Double
                Dim mValesDespensa As Double
                Dim mAcumulado As Double
                Dim mPorcentaje As Double
                Dim mValesMes As Double
                Dim mLimite As Double
                Dim mGravados As Double
                Dim mMontoIcg As Double

                ' Two limits are used: the worker's minimum wage from GetSalarioMinimo_ for the
                ' monthly cap and the exempt part, and the SalarioMinimoDf parameter for the daily
                ' 40% cap.
                mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                mLimite = gPARAMS02.SalarioMinimoDf

                ' A capture overrides the formula completely and also skips the monthly cap. The
                ' first non-zero field is used, or 0 if all are zero.
                If .Item("45").Capturado = True Then
                    If .Item("45").Cap1 <> 0 Then
                        mValesDespensa = .Item("45").Cap1
                    ElseIf .Item("45").Cap2 <> 0 Then
                        mValesDespensa = .Item("45").Cap2
                    ElseIf .Item("45").Cap3 <> 0 Then
                        mValesDespensa = .Item("45").Cap3
                    Else
                        mValesDespensa = 0
                    End If
                Else
                    ' Only the first letter of the trimmed worker type is tested: an "S" takes the
                    ' ValesDespensaSp rate, and any other value takes ValesDespensaCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPorcentaje = gPARAMS02.ValesDespensaSp
                    Else
                        mPorcentaje = gPARAMS02.ValesDespensaCp
                    End If

                    ' The month-to-date vacation and valid days from the annual collection are
                    ' added to this period's net days, so the month-end run pays for the whole
                    ' month.
                    mAcumulado = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                    ' Outside the last period of the month the amount stays at 0 and no voucher is
                    ' paid.
                    If mPERIODO.IsMesFin = True Then
                        ' The daily voucher is capped at 40% of the parameter minimum. For
                        ' example, a wage of 500 at 0.1 gives 50 a day, and a limit of 100 caps it
                        ' at 40; with 15 net days and 15 accumulated days the result is 40 * 30 =
                        ' 1200.
                        If mTRABAJADOR.SueldoDiario * mPorcentaje > (mLimite * 0.4) Then
                            mValesDespensa = (mLimite * 0.4) * (mDiasNetos + mAcumulado)
                        Else
                            mValesDespensa = mTRABAJADOR.SueldoDiario * (mDiasNetos + mAcumulado) * mPorcentaje
                        End If
                    End If


                    ' The cap is 30 minimum-wage days, spread over the real length of the
                    ' month and multiplied by net plus accumulated days. For example, minimum
                    ' 100, a 31-day month and 30 days give 100 * 30 / 31 * 30 = 2903.23.
                    mLimiteGravado = mSalarioMinimo * 30 / DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                    mLimiteGravado *= (mDiasNetos + mAcumulado)

                    ' The monthly cap applies only to the computed amount, never to a captured
                    ' one.
                    If mValesDespensa > mLimiteGravado Then
                        mValesDespensa = mLimiteGravado
                    End If

                End If

                'SE LE QUITAN LOS DECIMALES------------------------------------
                If mValesDespensa - CDbl(Decimal.Truncate(CDec(mValesDespensa))) > 0.5 Then
                    ' Decimal.Truncate removes the decimals toward zero, so 2903.23 becomes 2903
                    ' and 2903.80 becomes 2903.
                    mValesDespensa = CDbl(Decimal.Truncate(CDec(mValesDespensa)))
                Else
                    mValesDespensa = CDbl(Decimal.Truncate(CDec(mValesDespensa)))
                End If


                'SI ES LA SUCURSAL 21, SE PAGA EL VALE
                If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "21" Then
                    ' Only workers whose trimmed branch key starts with "21" receive the voucher,
                    ' and it is also copied to PVAL. For everyone else the 45 total is zeroed and
                    ' PVAL is left alone.
                    .Item("45").Total = mValesDespensa
                    .Item("PVAL").Total = mValesDespensa
                Else
                    .Item("45").Total = 0
                End If

                '1: EXENTO
                mLimiteGravado = mSalarioMinimo * mDiasNetos
                ' The exempt part is the lesser of the paid voucher and the minimum wage times
                ' this period's net days only, without the accumulated days. For example, a
                ' payment of 1200, a minimum of 100 and 15 days give a limit of 1500, so all 1200
                ' is exempt.
                mGravados = IIf(.Item("45").Total <= mLimiteGravado, .Item("45").Total, mLimiteGravado)
                .Item("EX49").Total = mGravados
                .Item("EXEN").Total += .Item("EX49").Total
                ' Only the amount above the exempt limit adds to PGR1, while EXEN receives the
                ' exempt part. Both are running sums.
                .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                .Item("49").Exento = mGravados
                ' The exempt amount is written into concept 49, and its taxable part is derived
                ' from whatever total 49 holds at this point.
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

            Catch ex As Exception
                MessageBox.Show("c_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Every positive-type concept (TipoConcepto "P") with a non-zero total whose key is listed in
    ''' the ConceptosPrevisionSocial parameter is added into concept 49. The whole resulting 49
    ''' total is then marked as exempt in EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SE LLAMA DEL COLLECT_MINETRA
        'SE AGREGAN BONOS QUE SON PREVISION SOCIAL
        '('OTRAS PREVISIONES SOCIALES')
        Dim mBuscar As String
        With mCONCEPTOS
            Try
                Dim ua, ub As Double

                '1) SUMAR AL CONCEPTO DE PREVISON SOCIAL los que le pongan
                For Each mCPTO As CLS_CONCEPTO In mCONCEPTOS
                    ' The surrounding commas mean a key matches only as a whole entry of
                    ' ConceptosPrevisionSocial (spaces ignored). This stops 4 from matching
                    ' the start of 45 and 5 from matching its end.
                    mBuscar = "," & mCPTO.Clave.Trim & ","
                    '2) con estos conceptos como si fuera prevision social               
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", mBuscar) And _
                       mCPTO.TipoConcepto.Trim = "P" And _
                       mCPTO.Total <> 0 Then
                        ' The sum is added onto the value 49 already holds, so 49 should start
                        ' from its own amount before this loop.
                        .Item("49").Total += mCPTO.Total
                    End If
                Next

                ' EX49 is overwritten, not increased, so it ends equal to the full 49 total,
                ' including the added concepts.
                .Item("EX49").Total = .Item("49").Total

            Catch ex As Exception
                MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' When PIMTP is captured, its total is the first non-zero capture field, or 0. When it is not
    ''' captured, the total is not changed here.
    ''' </summary>
    Public Function c_PIMTP_Prov_Imss_Trab_Pat(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                Dim mCONCEPTO As CLS_CONCEPTO
                mCONCEPTO = mCONCEPTOS.Item("PIMTP")

                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("c_PIMTP_Prov_Imss_Trab_Pat : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' This uses the same captured-only rule as PIMTP, applied to PIMTPC.
    ''' </summary>
    Public Function c_PIMTPC_Prov_Imss_Trab_Pat_cyv(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                Dim mCONCEPTO As CLS_CONCEPTO
                mCONCEPTO = mCONCEPTOS.Item("PIMTPC")

                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                End If


            Catch ex As Exception
                MessageBox.Show("c_PIMTPC_Prov_Imss_Trab_Pat_cyv : " & ex.Message)
            End Try

        End With
    End Function
    ''' <summary>
    ''' Vacation days come from the capture when there is one; otherwise they come from the worker's
    ''' DiasVacaciones, with negative values turned into 0. The result feeds the net days used by
    ''' the voucher formula.
    ''' </summary>
    Public Function c_DVAC_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                Dim mCONCEPTO As CLS_CONCEPTO
                'DIAS DE VACACIONES

                mCONCEPTO = .Item("DVAC")

                ' A capture with all three fields at zero sets 0 days, overriding the worker's
                ' stored vacation days.
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    'Es momentaneo, se eliminara durante la pre-nomina
                    'la polizas se deben manejar por movimientos del suaurio
                    mCONCEPTO.Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)
                End If

            Catch ex As Exception
                MessageBox.Show("c_DVAC_DiasVacaciones : " & ex.Message)
            End Try

        End With
    End Function
    ''' <summary>
    ''' Paternity-leave days are Cap1 when captured; otherwise they are counted from absence records
    ''' of type PP. The count is also written back into Cap1, so later readers of Cap1 see the
    ''' computed number.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                'DIAS DE PERMISO POR PATERNIDAD
                'ANTES DIAS DE PATERNIDAD
                Dim mFechaInicial As Date
                Dim mFechaFinal As Date
                Dim mDias As Integer = 0

                If .Item("DPXP").Capturado = True Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value
                    ' uses the ordinary period dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If

                    ' If the worker's last movement falls inside the range, counting starts there.
                    ' For example, with a range from the 1st to the 15th and a movement on the
                    ' 10th, only the 10th to the 15th are counted.
                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' Single quotes in the worker key are doubled so they cannot end the string
                    ' literal in the filter. Both dates are included in the range.
                    Dim mWhere As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    Dim mREGISTROS() As DataRow = gdtAUSENTISMOSc.Select(mWhere)
                    ' Each matching row counts as one day, so two records for the same date count
                    ' as two.
                    mDias = mREGISTROS.Length

                    .Item("DPXP").Cap1 = mDias
                    .Item("DPXP").Total = mDias
                End If

            Catch ex As Exception
                MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' When DPEND is captured, its total is the first non-zero capture field, or 0. Without a
    ''' capture, the total keeps whatever value it already had, and that value goes into the voucher
    ''' formula's net days.
    ''' </summary>
    Public Function c_DPEND_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                Dim mCONCEPTO As CLS_CONCEPTO
                'DIAS PENDIENTES

                mCONCEPTO = .Item("DPEND")

                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    'Es momentaneo, se eliminara durante la pre-nomina
                    'la polizas se deben manejar por movimientos del suaurio

                End If

            Catch ex As Exception
                MessageBox.Show("c_DPEND_DiasPendientes : " & ex.Message)
            End Try
        End With
    End Function

End Class
