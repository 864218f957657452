' Calculates payroll deduction amounts for one worker in one period and writes each result into
' the worker's concept collection under its concept code. Most methods first check whether the
' concept was captured by hand and then use the first non-zero capture field. Otherwise they
' derive the amount from open balance rows, the worker's credit settings, global parameters
' (gPARAMS02), shared data tables for absences, incapacities and discount bands, or totals that
' other concepts already hold. Order matters: 65A reads the Total of 65, 67 and 67A copy the Total
' of 42, and the credit formulas read the day concepts DIAS, DPEND, DVIG, DAUS and DINCAP. Each
' method shows any exception in a message box and swallows it, and none sets a return value.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.MOD_TABLAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_BRISAVAN
        Implements I_FORMULARIO

        ''' <summary>
        ''' Builds concept 63 either from the captured amount or from every open balance row coded
        ''' 63. In the balance path, Total and Saldo are added to rather than set. The function
        ''' never assigns a return value, so callers see the result only through the concept object.
        ''' </summary>
        Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)

            ' Holds the balance left on the current row after this period's scheduled discount.
            ' Its sign decides what is deducted and what carries forward.
            Dim mSALDO_DEPOSITO As Double
            Dim mSALDO_CAJA_AHORRO As CLS_SALDOS


            Try

                ' A captured concept uses Cap1 alone. A captured zero gives a zero total and does
                ' not fall through to the balance calculation.
                If mCONCEPTOS("63").Capturado Then
                    If mCONCEPTOS("63").Cap1 <> 0 Then
                        mCONCEPTOS("63").Total = mCONCEPTOS("63").Cap1
                    Else
                        mCONCEPTOS("63").Total = 0
                    End If

                Else

                    ' Total starts at zero so that the loop's additions are the only contribution.
                    ' Saldo is not reset here.
                    mCONCEPTOS("63").Total = 0

                    '>>> Suma para caja
                    If Not mSALDOS Is Nothing Then
                        ' When the worker has no balance collection, concept 63 stays at the zero
                        ' set above.
                        For Each mSALDO_CAJA_AHORRO In mSALDOS

                            '63 = Prestamo caja de ahorro
                            If mSALDO_CAJA_AHORRO.ClaveConcepto = "63" Then

                                ' Example: Saldo 500 and Descuento 200 give 300. Saldo 150 and
                                ' Descuento 200 give -50.
                                mSALDO_DEPOSITO = mSALDO_CAJA_AHORRO.Saldo - mSALDO_CAJA_AHORRO.Descuento


                                ' With a positive remainder the full scheduled discount is taken;
                                ' otherwise only the remaining balance is taken, so no row
                                ' contributes more than its Saldo. With the two rows above that is
                                ' 200 and then 150.
                                With mCONCEPTOS("63")
                                    ' Total accumulates over every balance row of concept 63.
                                    ' Saldo adds up every matching row's remainder, from the 0
                                    ' the concept loaders set.
                                    .Total += IIf(mSALDO_DEPOSITO > 0, mSALDO_CAJA_AHORRO.Descuento, mSALDO_CAJA_AHORRO.Saldo)
                                End With

                                ' Only a positive remainder is carried forward. A row that is paid
                                ' off this period adds 0, so the two rows above add 300 and 0.
                                mCONCEPTOS("63").Saldo += IIf(mSALDO_DEPOSITO > 0, mSALDO_DEPOSITO, 0)

                            End If

                        Next
                    End If
                End If

            Catch exc As Exception

                ' The error is reported and swallowed, so the run continues with whatever Total
                ' and Saldo held when the exception occurred.
                MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & exc.Message)

            End Try

        End Function


        ''' <summary>
        ''' Applies the same balance-driven calculation as concept 63 to rows coded 64. A captured
        ''' 64 always takes Cap1, even a zero Cap1, because the inner test includes Capturado
        ''' through Or.
        ''' </summary>
        Function d_64_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

            Dim mSALDO_DEPOSITO As Double
            Dim mSALDO_CAJA_AHORRO As CLS_SALDOS


            Try

                ' Inside this block, .Item refers to mCONCEPTOS. The nested With further down
                ' temporarily switches the target to concept 64 itself.
                With mCONCEPTOS

                    If .Item("64").Capturado Then
                        If .Item("64").Cap1 <> 0 Or .Item("64").Capturado Then
                            .Item("64").Total = .Item("64").Cap1

                        ElseIf .Item("64").Cap2 <> 0 Then
                            .Item("64").Total = .Item("64").Cap2

                        ElseIf .Item("64").Cap3 <> 0 Then
                            .Item("64").Total = .Item("64").Cap3



                        End If

                    Else

                        ' Clears the total before summing so that only this period's matching
                        ' balance rows contribute.
                        .Item("64").Total = 0

                        '>>> Suma para caja
                        If Not mSALDOS Is Nothing Then
                            ' Each row coded 64 is processed independently. Several open rows for
                            ' the same concept therefore add up.
                            For Each mSALDO_CAJA_AHORRO In mSALDOS

                                If mSALDO_CAJA_AHORRO.ClaveConcepto = "64" Then

                                    ' Uses the same remainder rule as 63. Saldo 80 with Descuento
                                    ' 100 gives -20, so only 80 is deducted and nothing carries
                                    ' forward.
                                    mSALDO_DEPOSITO = mSALDO_CAJA_AHORRO.Saldo - mSALDO_CAJA_AHORRO.Descuento


                                    ' Inside this nested With, .Total is concept 64's total. After
                                    ' End With, .Item again refers to the whole collection, so the
                                    ' next line still reaches 64 through the key.
                                    With .Item("64")
                                        .Total += IIf(mSALDO_DEPOSITO > 0, mSALDO_CAJA_AHORRO.Descuento, mSALDO_CAJA_AHORRO.Saldo)
                                    End With

                                    .Item("64").Saldo += IIf(mSALDO_DEPOSITO > 0, mSALDO_DEPOSITO, 0)

                                End If

                            Next
                        End If

                    End If
                End With

            Catch exc As Exception

                MessageBox.Show("d_64_FONACOT_ : " & exc.Message)

            End Try

        End Function

        ''' <summary>
        ''' For a non-captured concept 65, charges only workers with a non-blank Referencia: minimum
        ''' wage × 0.2 × period days. For example, 200 × 0.2 × 15 = 600. With a blank Referencia the
        ''' total is left as it was, not reset. A captured 65 takes Cap1, or 0 when Cap1 is zero.
        ''' </summary>
        Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                       )

            Dim mCONCEPTOS_Trabajador As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodo As CLS_PERIODO
            Dim mSalarioMinimo As Double
            Dim oTrabajador As CLS_TRABAJADORc

            Try

                ' The method works through these locals from here on; all writes below go to the
                ' collection passed in.
                mCONCEPTOS_Trabajador = mCONCEPTOS
                oTrabajador = mTRABAJADOR
                oPeriodo = mPERIODO

                With mCONCEPTOS_Trabajador

                    If .Item("65").Capturado Then

                        If .Item("65").Cap1 <> 0 Then
                            .Item("65").Total = .Item("65").Cap1
                        Else
                            .Item("65").Total = 0
                        End If

                    Else

                        ' The minimum wage comes from the global parameters, which must be loaded
                        ' before any formula runs.
                        mSalarioMinimo = gPARAMS02.SalarioMinimoDf

                        If oTrabajador.Referencia.Trim <> "" Then
                            'Infonavit
                            .Item("65").Total = mSalarioMinimo * 0.2 * oPeriodo.Dias

                        End If

                    End If

                End With
            Catch exc As Exception

                ' Errors, including one from Trim on a Referencia that is Nothing, are shown and
                ' swallowed.
                Windows.Forms.MessageBox.Show("d_65_HABITACION_() : " & exc.Message)

            End Try

        End Function


        ''' <summary>
        ''' Computes concept 65 from the worker's credit type. Credits in minimum-wage multiples use
        ''' a percentage of the integrated salary over paid days. Fixed amounts are halved per
        ''' period, or prorated over 30 days when the period had absences, incapacities or a hire or
        ''' rehire. Bimester fixed credits are prorated over the bimester's days. A captured 65
        ''' takes Cap1, or 0 when Cap1 is zero.
        ''' </summary>
        Public Function d_65_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                       )
            'Infonavit
            Dim mCONCEPTOS_Trabajador As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodo As CLS_PERIODO
            Dim ld_Salario_Minimo As Double
            Dim mDIAS_POR_MES As Integer
            Dim ld_Periodos_Por_Mes As Integer
            Dim mDiasTrabajados As Double
            Dim oTrabajador As CLS_TRABAJADORc

            Dim mFaltas() As DataRow
            Dim drRegimenes() As DataRow
            Dim mIncapacidades() As DataRow
            ' Only the counts of absence and incapacity rows matter; the rows themselves are not
            ' read.
            Dim i_numFaltas As Integer = 0, i_numIncapacidades As Integer = 0
            Dim li_SMgeneral As Double
            Dim ld_NumSMGP As Double
            Dim mPorcentajeAplicado As Double = 0
            ' This flag is set when a hire or rehire falls inside the period, and it forces the
            ' prorated fixed-amount formula.
            Dim continuaparaIMSS As Boolean = False
            Dim msqlstr As String

            Try
                oTrabajador = mTRABAJADOR

                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_Trabajador = mCONCEPTOS

                oPeriodo = mPERIODO


                'Ahora el infonavit se cobra tambien por DIAS PAGADOS

                ld_Periodos_Por_Mes = oPeriodo.Dias
                ' The period's own day count is replaced by 15, so the fixed-amount branch always
                ' splits the monthly credit as 30 / 15 = 2 periods.
                ld_Periodos_Por_Mes = 15

                ' Example: DiasTrabajados 15 and DIAS 2 give 13. The formulas below add DIAS and
                ' DPEND back, so with DPEND 1 the day base is 13 + 1 + 2 = 16.
                mDiasTrabajados = oTrabajador.DiasTrabajados - mCONCEPTOS_Trabajador.Item("DIAS").Total

                With mCONCEPTOS_Trabajador

                    ' A hand-captured amount overrides every credit formula below.
                    If .Item("65").Capturado Then

                        If .Item("65").Cap1 <> 0 Then
                            .Item("65").Total = .Item("65").Cap1
                        Else

                            .Item("65").Total = 0

                        End If

                    Else


                        ' b.	Los créditos en VSMGVDF, porcentaje de salario o a veces, cuota fija de amortización mensual. 
                        '      Los descuentos por Crédito Infonavit se calculan una vez por mes y el monto se divide a la mitad en la primera quincena y el resto en la segunda.
                        '      El descuento por Crédito Infonavit el patrón puede reiniciarlo en el momento que el trabajador se reintegre. 


                        'AYUDANTE: En FALTAS DEL EMPLEADOS, se pone las faltas que hya tenido en la 13va catorcena,
                        'en el 2do (Mes o Bimestre),
                        'y cuando ingresó, de este modo el mes se pagará completo


                        '1.-RECUPERAR INCAPACIDADES y FALTAS  DEL MES

                        msqlstr = "(cve146='" & Replace(oTrabajador.Clave, "'", "''") & "') and " & _
                                "(fha194>='" & Format(oPeriodo.FechaCorteInicial, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(oPeriodo.FechaCorteFinal, "dd/MM/yyyy") & "') and " & _
                                "(tipo='F' or tipo='S' or tipo='P' or tipo='X')"

                        ' The filter selects this worker's absences of type F, S, P or X dated
                        ' within the period's cutoff range. Single quotes in the key are doubled
                        ' so the key stays a literal inside the DataTable.Select expression.
                        mFaltas = gdtFALTAS.Select(msqlstr)

                        i_numFaltas = mFaltas.Length

                        ' The same cutoff window is applied to incapacities, matched on
                        ' CLAVE_TRABAJADOR, with the same quote doubling.
                        msqlstr = "(CLAVE_TRABAJADOR = '" + Replace(oTrabajador.Clave, "'", "''") + "') and " + _
                         "(fecha>='" + Format(oPeriodo.FechaCorteInicial, "dd/MM/yyyy") + "' and " + _
                         "fecha<='" + Format(oPeriodo.FechaCorteFinal, "dd/MM/yyyy") + "')"

                        mIncapacidades = gdtINCAPACIDADES.Select(msqlstr)

                        i_numIncapacidades = mIncapacidades.Length

                        'RECUPERAR INCAPACIDADES DEL TRABAJADOR
                        '====================================================

                        '2.-AGREGAR SI HUBO ALTAS Y REINGRESOS

                        If ((oTrabajador.UltimoMovimiento = "A" Or oTrabajador.UltimoMovimiento = "R") And (oTrabajador.FechaUltimoMov >= oPeriodo.FechaInicial And oTrabajador.FechaUltimoMov <= oPeriodo.FechaFinal)) Then
                            ' Only movement A or R counts, and it is tested against the period's
                            ' start and end dates rather than the cutoff dates used for the
                            ' absence filters.
                            continuaparaIMSS = True
                        End If


                        '3.-MULTIPLICAR DIAS*SDI * PORCENTAJE DE DESCUENTO  (SOLO SI SE COBRA INFONAVIT)

                        'CREDITO EN SALARIOS MINIMOS
                        'SI EL CREDITO ES MENOR O IGUAL ENTONCES COBRAR POR EL MONTO DEL CREDITO DIVIDIDO 
                        'ENTRE EL NUMERO DE PERIODOS AL MES

                        If oTrabajador.TipoCredito = enumTipoCreditoi.VSMrealPagoFijo Or oTrabajador.TipoCredito = enumTipoCreditoi.VSMPeriodoActual Then
                            'Descuento en Veces el SMGVDF
                            '============================


                            If oTrabajador.FechaOtorgamiento <= "30/1/1998" Then

                                ' Applies to credits granted on or before the fixed date in the If
                                ' above. The integrated salary is expressed in minimum wages, so
                                ' 300 / 100 gives 3.
                                ld_Salario_Minimo = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(oTrabajador, oPeriodo))
                                ld_NumSMGP = oTrabajador.SueldoIntegrado / ld_Salario_Minimo
                                ' The band's lower bound is exclusive and its upper bound
                                ' inclusive, so 3 matches a row from 2 to 3 but not one from 3 to
                                ' 4. Only the first matching row is used.
                                drRegimenes = gdtDESCUENTOsINFONAVIT.Select(("Rango_inferior < " + CStr(ld_NumSMGP)) + " AND Rango_superior >= " + CStr(ld_NumSMGP))
                                ' When no band matches, mPorcentajeAplicado stays 0 and concept 65
                                ' comes out as 0.
                                If (drRegimenes.Length > 0) Then
                                    ' A credit value of 20, 25 or 30 selects the column of the
                                    ' same name in the matched band. Any other value is itself
                                    ' used as the percentage, but only when a band was found.
                                    If oTrabajador.ValorCredito = 20 Then
                                        mPorcentajeAplicado = CDbl(drRegimenes(0).Item("20%"))
                                    Else
                                        If oTrabajador.ValorCredito = 25 Then
                                            mPorcentajeAplicado = CDbl(drRegimenes(0).Item("25%"))
                                        Else
                                            If oTrabajador.ValorCredito = 30 Then
                                                mPorcentajeAplicado = CDbl(drRegimenes(0).Item("30%"))
                                            Else
                                                mPorcentajeAplicado = oTrabajador.ValorCredito
                                            End If
                                        End If
                                    End If
                                End If

                                ' Example: percentage 20, integrated salary 300 and a day base of
                                ' 16 give 20 × 300 × 16 / 100 = 960.
                                .Item("65").Total = mPorcentajeAplicado * (oTrabajador.SueldoIntegrado * (mDiasTrabajados + .Item("DPEND").Total + .Item("DIAS").Total)) / 100
                            Else
                                ' Credits granted after the date use ValorCredito directly as the
                                ' percentage. For example, 25 with the same salary and days gives
                                ' 1200.
                                .Item("65").Total = oTrabajador.ValorCredito * (oTrabajador.SueldoIntegrado * (mDiasTrabajados + .Item("DPEND").Total + .Item("DIAS").Total)) / 100

                            End If

                        Else

                            ' Fixed-amount credit for the current period.
                            If oTrabajador.TipoCredito = enumTipoCreditoi.CantidadFijaPeriodoActual Then

                                'Descuento en monto fijo del salario minimo
                                '==========================================

                                'Ahora el descuento deberá ser proporcional

                                If i_numFaltas = 0 And i_numIncapacidades = 0 And Not continuaparaIMSS Then

                                    ' A full period with no absences, incapacities or hire takes
                                    ' half the monthly amount, because 30 / 15 = 2. ValorCredito
                                    ' 1000 gives 500.
                                    .Item("65").Total = oTrabajador.ValorCredito / (30 / ld_Periodos_Por_Mes)

                                Else

                                    ' Otherwise the monthly amount is prorated on a 30-day month.
                                    ' 1000 / 30 × 12 days gives 400.
                                    .Item("65").Total = oTrabajador.ValorCredito / 30 * (mDiasTrabajados + .Item("DPEND").Total + .Item("DIAS").Total)

                                End If


                            Else

                                ' If the credit type matches none of the branches tested, concept
                                ' 65 keeps whatever Total it already had.
                                If oTrabajador.TipoCredito = enumTipoCreditoi.CantidadFijaBimestreActual Then

                                    'Descuento en monto fijo del salario minimo *2 para computar el BIMESTRE completo
                                    '================================================================================

                                    'Los trabajadores que en el bimestre que justo se cubre el credito, no se les debe una parte
                                    'entonces se debe de calcular como proporcional por los dias pagados por semestre
                                    li_SMgeneral = gPARAMS02.SalarioMinimoDf
                                    ' DiasBimestre_ supplies the day count of the bimester
                                    ' containing the period start, which becomes the divisor of
                                    ' the formula below. Example: minimum wage 100, ValorCredito
                                    ' 1.5, a 61-day bimester and a 15-day base give 100 × 1.5 × 2
                                    ' / 61 × 15 ≈ 73.77.
                                    mDIAS_POR_MES = MOD_FUNCIONES.DiasBimestre_(oPeriodo.FechaInicial)

                                    'PARA INFONAVIT SI MANEJAMOS EL BIMESTRE (2 MESES)
                                    'SM (Bimestre) = SM(1 MES)*2 MESES / 60 dias 
                                    'dado que los pagos de infonavit son los dias pagados, y
                                    'la parte proporcional = POR EL RESULTADO DE COMPLETO 
                                    .Item("65").Total = li_SMgeneral * oTrabajador.ValorCredito * 2 / mDIAS_POR_MES * (mDiasTrabajados + .Item("DPEND").Total + .Item("DIAS").Total)

                                End If

                            End If

                        End If

                    End If

                End With


            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_65_CREDITO_INFONAVIT_ : " & exc.Message)

            End Try


        End Function

        ''' <summary>
        ''' Computes the housing insurance concept 65A, spreading the policy amount over the
        ''' bimester's periods and capping the bimester's accumulation at that amount. It charges
        ''' only while concept 65 has a positive Total this period, so it must run after the credit
        ''' calculation. mANUALES supplies the amount already accumulated in the bimester.
        ''' </summary>
        Public Function d_65A_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                       )

            Dim mCONCEPTOS_Trabajador As CLS_COLLECTION_CONCEPTOS
            Dim mSeguroBimestral As Double
            Dim mCONCEPTOS_Anuales As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oPeriodo As CLS_PERIODO

            Try

                oTrabajador = mTRABAJADOR
                oPeriodo = mPERIODO
                mCONCEPTOS_Trabajador = mCONCEPTOS
                mCONCEPTOS_Anuales = mANUALES

                'Infonavit
                'Seguro de vivienda
                With mCONCEPTOS_Trabajador

                    ' A captured 65A takes the first non-zero of Cap1, Cap2 and Cap3.
                    If .Item("65A").Capturado Then

                        If .Item("65A").Cap1 <> 0 Then
                            .Item("65A").Total = .Item("65A").Cap1
                        Else
                            If .Item("65A").Cap2 <> 0 Then
                                .Item("65A").Total = .Item("65A").Cap2
                            Else
                                If .Item("65A").Cap3 <> 0 Then
                                    .Item("65A").Total = .Item("65A").Cap3
                                Else
                                    .Item("65A").Total = .Item("65A").Cap1
                                End If
                            End If

                        End If

                    Else


                        ' Both conditions are required: a credit discount this period, and a
                        ' bimester accumulation still below the policy amount.
                        If (.Item("65").Total > 0) And (mCONCEPTOS_Anuales.Item("65A").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit) Then
                            If oPeriodo.IsBimestreFin Then
                                ' The last period of the bimester takes whatever is left. With a
                                ' policy of 15 and 13 already accumulated, that is 2.
                                .Item("65A").Total = gPARAMS02.PolizaSeguroInfonavit - mCONCEPTOS_Anuales.Item("65A").AcumuladoBimestral
                            Else
                                ' Otherwise the policy is spread evenly: 15 over 4 periods gives
                                ' 3.75 per period.
                                mSeguroBimestral = gPARAMS02.PolizaSeguroInfonavit / oPeriodo.PeriodosBimestre

                                ' The even share is capped so the bimester never exceeds the
                                ' policy. With 13 accumulated, 13 + 3.75 = 16.75 > 15, so only 2
                                ' is charged.
                                If mCONCEPTOS_Anuales.Item("65A").AcumuladoBimestral + mSeguroBimestral <= gPARAMS02.PolizaSeguroInfonavit Then
                                    .Item("65A").Total = mSeguroBimestral
                                Else
                                    .Item("65A").Total = gPARAMS02.PolizaSeguroInfonavit - mCONCEPTOS_Anuales.Item("65A").AcumuladoBimestral
                                End If

                            End If
                        Else
                            ' Zero when there is no credit discount this period or the policy is
                            ' already covered.
                            .Item("65A").Total = 0
                        End If

                    End If

                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_65A_MANTENIMIENTO_VIVIENDA_ : " & exc.Message)
            End Try

        End Function


        ''' <summary>
        ''' Sets 65B only when it was captured, using the first non-zero of Cap1, Cap2 and Cap3. If
        ''' it was not captured, or all three fields are zero, Total is left unchanged.
        ''' </summary>
        Public Function d_65B_AJUSTE_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                       )

            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodo As CLS_PERIODO
            Dim oTrabajador As CLS_TRABAJADORc

            Try
                oTrabajador = mTRABAJADOR
                oPeriodo = mPERIODO

                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS

                'Infonavit
                'Ajuste para el pago del credito infonavit
                With mCONCEPTOS_General
                    '65B = Capturado unicamente
                    If .Item("65B").Capturado Then

                        If .Item("65B").Cap1 <> 0 Then
                            .Item("65B").Total = .Item("65B").Cap1

                        ElseIf .Item("65B").Cap2 <> 0 Then
                            .Item("65B").Total = .Item("65B").Cap2

                        ElseIf .Item("65B").Cap3 <> 0 Then
                            .Item("65B").Total = .Item("65B").Cap3

                        End If

                    End If

                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_65B_AJUSTE_CREDITO_INFONAVIT_ : " & exc.Message)

            End Try


        End Function

        ''' <summary>
        ''' A variant of the credit calculation for concept 65 that counts days from the period
        ''' start to the worker's leaving date. It uses DVIG for percentage credits and the counted
        ''' days for fixed-amount credits.
        ''' </summary>
        Public Function d_65_CREDITO_INFONAVIT_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                )
            'Infonavit
            Dim mCONCEPTOS_Trabajador As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodo As CLS_PERIODO

            Dim ld_Salario_Minimo As Double
            Dim mDIAS_POR_MES As Integer

            Dim mDiasTrabajados As Integer
            Dim mDias_bimestre As Integer

            Dim oTrabajador As CLS_TRABAJADORc

            Try

                oTrabajador = mTRABAJADOR

                mCONCEPTOS_Trabajador = mCONCEPTOS

                oPeriodo = mPERIODO

                mDIAS_POR_MES = oPeriodo.Dias

                ' This replaces the value assigned just above. DateDiff counts whole days, and +1
                ' includes both ends: starting on day 1 and leaving on day 10 gives 10. The next
                ' step subtracts the DAUS and DINCAP totals, so 10 − 2 leaves 8.
                mDIAS_POR_MES = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mTRABAJADOR.FechaBaja) + 1

                'SE DESCONTARAN LOS DIAS DE UNION LIBRE Y LOS DIAS DOBLES
                mDIAS_POR_MES = mDIAS_POR_MES - mCONCEPTOS_Trabajador.Item("DAUS").Total - mCONCEPTOS_Trabajador.Item("DINCAP").Total

                ' DIAS is removed here and added back in the bimester formula, leaving
                ' DiasTrabajados + DPEND as that formula's day base.
                mDiasTrabajados = oTrabajador.DiasTrabajados - mCONCEPTOS_Trabajador.Item("DIAS").Total

                With mCONCEPTOS_Trabajador

                    If .Item("65").Capturado Then


                        If .Item("65").Cap1 <> 0 Then
                            .Item("65").Total = .Item("65").Cap1


                        Else

                            .Item("65").Total = 0


                        End If

                    Else

                        If oTrabajador.TipoCredito = enumTipoCreditoi.VSMrealPagoFijo Or oTrabajador.TipoCredito = enumTipoCreditoi.VSMPeriodoActual Then

                            ' Percentage credits use DVIG rather than worked days. ValorCredito
                            ' 20, salary 300, DVIG 8, and DPEND and DIAS at 0 give 20 × 300 × 8 /
                            ' 100 = 480.
                            .Item("65").Total = (oTrabajador.ValorCredito) * (oTrabajador.SueldoIntegrado * (.Item("DVIG").Total + .Item("DPEND").Total + .Item("DIAS").Total)) / 100

                        Else

                            If oTrabajador.TipoCredito = enumTipoCreditoi.CantidadFijaPeriodoActual Then

                                ' Example with 8 counted days: 1000 / (30 / 8) = 266.67. Because
                                ' "/" is floating division, 0 days makes 30 / 0 infinite and the
                                ' total comes out as 0.
                                .Item("65").Total = oTrabajador.ValorCredito / (30 / mDIAS_POR_MES)


                            Else

                                If oTrabajador.TipoCredito = enumTipoCreditoi.CantidadFijaBimestreActual Then

                                    'Descuento en monto fijo del salario minimo *2 para computar el BIMESTRE completo
                                    '================================================================================

                                    'Los trabajadores que en el bimestre que justo se cubre el credito, no se les debe una parte
                                    'entonces se debe de calcular como proporcional por los dias pagados por semestre
                                    ld_Salario_Minimo = gPARAMS02.SalarioMinimoDf
                                    ' The bimester prorating matches the one in
                                    ' d_65_CREDITO_INFONAVIT_: the bimester's days divide the
                                    ' doubled monthly amount.
                                    mDias_bimestre = MOD_FUNCIONES.DiasBimestre_(oPeriodo.FechaInicial)

                                    'PARA INFONAVIT SI MANEJAMOS EL BIMESTRE (2 MESES)
                                    'SM (Bimestre) = SM(1 MES)*2 MESES / 60 dias 
                                    'dado que los pagos de infonavit son los dias pagados, y
                                    'la parte proporcional = POR EL RESULTADO DE COMPLETO 
                                    .Item("65").Total = ld_Salario_Minimo * oTrabajador.ValorCredito * 2 / mDias_bimestre * (mDiasTrabajados + .Item("DPEND").Total + .Item("DIAS").Total)

                                End If

                            End If

                        End If


                    End If

                End With


            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_65_CREDITO_INFONAVIT_ : " & exc.Message)

            End Try


        End Function

        ''' <summary>
        ''' Writes the same concept 65B as d_65B_AJUSTE_CREDITO_INFONAVIT_ but without checking
        ''' Capturado. Whichever of the two runs later decides the stored Total. If all capture
        ''' fields are zero, Total is left unchanged.
        ''' </summary>
        Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                     )

            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS

            Try

                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS

                'Gafetes
                With mCONCEPTOS_General
                    '65B = Capturado unicamente
                    If .Item("65B").Cap1 <> 0 Then
                        .Item("65B").Total = .Item("65B").Cap1

                    ElseIf .Item("65B").Cap2 <> 0 Then
                        .Item("65B").Total = .Item("65B").Cap2

                    ElseIf .Item("65B").Cap3 <> 0 Then
                        .Item("65B").Total = .Item("65B").Cap3

                    End If
                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_65B_GAFETES_() : " & exc.Message)

            End Try

        End Function

        ''' <summary>
        ''' For concept 65C, Cap1 is a number of days multiplied by the daily salary: 3 × 250 gives
        ''' 750. Cap2 and Cap3, when used, are taken as ready amounts. If all three are zero, Total
        ''' is left unchanged.
        ''' </summary>
        Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                     )

            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc

            Try
                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS

                oTrabajador = mTRABAJADOR

                'Dias pagados 
                With mCONCEPTOS_General

                    If .Item("65C").Cap1 <> 0 Then
                        .Item("65C").Total = .Item("65C").Cap1 * oTrabajador.SueldoDiario

                    ElseIf .Item("65C").Cap2 <> 0 Then
                        .Item("65C").Total = .Item("65C").Cap2

                    ElseIf .Item("65C").Cap3 <> 0 Then
                        .Item("65C").Total = .Item("65C").Cap3
                    End If
                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & exc.Message)

            End Try

        End Function

        ''' <summary>
        ''' Concept 65D takes the first non-zero capture field. It is never calculated, and all-zero
        ''' captures leave Total unchanged.
        ''' </summary>
        Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                     )


            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS

            Try

                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS

                'Clases de ingles 
                With mCONCEPTOS_General
                    '65D = Capturado unicamente
                    If .Item("65D").Cap1 <> 0 Then

                        .Item("65D").Total = .Item("65D").Cap1

                    ElseIf .Item("65D").Cap2 <> 0 Then
                        .Item("65D").Total = .Item("65D").Cap2

                    ElseIf .Item("65D").Cap3 <> 0 Then
                        .Item("65D").Total = .Item("65D").Cap3
                    End If
                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_65D_CLASES_INGLES_() : " & exc.Message)

            End Try

        End Function

        ''' <summary>
        ''' Concept 65G follows the same first-non-zero capture rule, with no calculation.
        ''' </summary>
        Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                     )


            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS

            Try

                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS

                With mCONCEPTOS_General
                    '65G = Capturado unicamente
                    If .Item("65G").Cap1 <> 0 Then

                        .Item("65G").Total = .Item("65G").Cap1

                    ElseIf .Item("65G").Cap2 <> 0 Then
                        .Item("65G").Total = .Item("65G").Cap2

                    ElseIf .Item("65G").Cap3 <> 0 Then
                        .Item("65G").Total = .Item("65G").Cap3
                    End If
                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_65G_UNIFORMES_() : " & exc.Message)

            End Try

        End Function

        ''' <summary>
        ''' Concept 65H likewise takes only captured amounts, with Cap1 taking priority over Cap2
        ''' and Cap3.
        ''' </summary>
        Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                     )


            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS

            Try

                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS

                With mCONCEPTOS_General
                    '65H = Capturado unicamente
                    If .Item("65H").Cap1 <> 0 Then

                        .Item("65H").Total = .Item("65H").Cap1

                    ElseIf .Item("65H").Cap2 <> 0 Then
                        .Item("65H").Total = .Item("65H").Cap2

                    ElseIf .Item("65H").Cap3 <> 0 Then
                        .Item("65H").Total = .Item("65H").Cap3
                    End If
                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_65H_POBLADO_APOYO_() : " & exc.Message)

            End Try

        End Function


        ''' <summary>
        ''' Concept 66A uses captured values only. An empty capture keeps the previous Total.
        ''' </summary>
        Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                   )


            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS

            Try
                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS

                With mCONCEPTOS_General
                    '66A = Capturado unicamente
                    If .Item("66A").Cap1 <> 0 Then

                        .Item("66A").Total = .Item("66A").Cap1

                    ElseIf .Item("66A").Cap2 <> 0 Then
                        .Item("66A").Total = .Item("66A").Cap2

                    ElseIf .Item("66A").Cap3 <> 0 Then
                        .Item("66A").Total = .Item("66A").Cap3
                    End If
                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_66A_CURSO_INGLES_() : " & exc.Message)

            End Try

        End Function

        ''' <summary>
        ''' Concept 66B uses captured values only, picking the first non-zero field.
        ''' </summary>
        Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                   )


            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS

            Try
                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS

                With mCONCEPTOS_General
                    '66B = Capturado unicamente
                    If .Item("66B").Cap1 <> 0 Then

                        .Item("66B").Total = .Item("66B").Cap1

                    ElseIf .Item("66B").Cap2 <> 0 Then
                        .Item("66B").Total = .Item("66B").Cap2

                    ElseIf .Item("66B").Cap3 <> 0 Then
                        .Item("66B").Total = .Item("66B").Cap3
                    End If
                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_66B_CURSO_FRANCES_() : " & exc.Message)

            End Try

        End Function

        ''' <summary>
        ''' Concept 66C uses captured values only, picking the first non-zero field.
        ''' </summary>
        Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                   )

            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS

            Try
                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS

                With mCONCEPTOS_General
                    '66C = Capturado unicamente
                    If .Item("66C").Cap1 <> 0 Then

                        .Item("66C").Total = .Item("66C").Cap1

                    ElseIf .Item("66C").Cap2 <> 0 Then
                        .Item("66C").Total = .Item("66C").Cap2

                    ElseIf .Item("66C").Cap3 <> 0 Then
                        .Item("66C").Total = .Item("66C").Cap3
                    End If
                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_66C_DESC_CALZADO_() : " & exc.Message)

            End Try

        End Function

        ''' <summary>
        ''' Sets concept 67 from the first non-zero capture field. The fund methods below also write
        ''' 67, so the method that runs last determines its Total. mTRABAJADOR, mPERIODO and mSALDOS
        ''' are not read.
        ''' </summary>
        Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mSALDOS As CLS_SALDOS_COLLECTION _
      )
            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS


            Try

                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS
                'AJUSTE AL SUELDO NETO, 67,(Este va de la mano con el 11 pesos).
                With mCONCEPTOS_General
                    '67 = Capturado unicamente
                    If .Item("67").Cap1 <> 0 Then

                        .Item("67").Total = .Item("67").Cap1

                    ElseIf .Item("67").Cap2 <> 0 Then
                        .Item("67").Total = .Item("67").Cap2

                    ElseIf .Item("67").Cap3 <> 0 Then
                        .Item("67").Total = .Item("67").Cap3
                    End If

                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & exc.Message)

            End Try


        End Function

        ''' <summary>
        ''' Fills concepts 67 and 67A together. A captured non-zero Cap1 goes into both. Otherwise
        ''' both copy concept 42's Total, so 42 must be calculated first, and each Saldo becomes its
        ''' annual accumulation plus this period. A captured zero Cap1 leaves both concepts
        ''' unchanged.
        ''' </summary>
        Function d_67_FONDO_AHORRO_EMP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
  )
            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS

            Try

                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS
                'FONDO DE AHORRO EMPLEADO, 67,(Este va de la mano con el 11 pesos).
                With mCONCEPTOS_General
                    '67 = Capturado unicamente
                    If .Item("67").Capturado Then

                        If .Item("67").Cap1 <> 0 Then
                            .Item("67").Total = .Item("67").Cap1
                            .Item("67A").Total = .Item("67").Cap1

                        End If

                    Else

                        ' Both concepts mirror concept 42, so 67 and 67A always carry the same
                        ' period amount here.
                        .Item("67").Total = .Item("42").Total
                        .Item("67A").Total = .Item("42").Total

                        If Not mANUALES.Item("54") Is Nothing Then
                            ' Example: 42 at 150 and an annual 67 accumulation of 900 give a Saldo
                            ' of 1050.
                            .Item("67").Saldo = mANUALES.Item("67").AcumuladoAnual + .Item("67").Total
                            .Item("67A").Saldo = mANUALES.Item("67A").AcumuladoAnual + .Item("67A").Total

                        Else
                            ' Without annual data, the balance is just this period's amount.
                            .Item("67").Saldo = .Item("67").Total
                            .Item("67A").Saldo = .Item("67A").Total

                        End If


                    End If

                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_67_FONDO_AHORRO_ : " & exc.Message)

            End Try


        End Function

        ''' <summary>
        ''' Runs exactly the same steps as d_67_FONDO_AHORRO_EMP_ on the same keys. Calling either
        ''' one leaves 67 and 67A in the same state.
        ''' </summary>
        Function d_67A_FONDO_AHORRO_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
  )
            Dim mCONCEPTOS_General As CLS_COLLECTION_CONCEPTOS

            Try

                'CONCEPTOS DEL TRABAJADOR
                mCONCEPTOS_General = mCONCEPTOS
                'FONDO DE AHORRO EMPLEADO, 67,(Este va de la mano con el 11 pesos).
                With mCONCEPTOS_General
                    '67 = Capturado unicamente
                    If .Item("67").Capturado Then

                        If .Item("67").Cap1 <> 0 Then
                            .Item("67").Total = .Item("67").Cap1
                            .Item("67A").Total = .Item("67").Cap1

                        End If

                    Else

                        ' The period amount again comes from concept 42, which must already be
                        ' totalled.
                        .Item("67").Total = .Item("42").Total
                        .Item("67A").Total = .Item("42").Total

                        If Not mANUALES.Item("54") Is Nothing Then
                            ' The running balance is the annual accumulation plus this period.
                            ' With annual 400 and a period amount of 100, the balance is 500.
                            .Item("67").Saldo = mANUALES.Item("67").AcumuladoAnual + .Item("67").Total
                            .Item("67A").Saldo = mANUALES.Item("67A").AcumuladoAnual + .Item("67A").Total

                        Else
                            .Item("67").Saldo = .Item("67").Total
                            .Item("67A").Saldo = .Item("67A").Total

                        End If


                    End If

                End With

            Catch exc As Exception

                Windows.Forms.MessageBox.Show("d_67_FONDO_AHORRO_ : " & exc.Message)

            End Try


        End Function


    End Class


End Namespace
