Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

#Region "Deducciones"


    ''' <summary>
    ''' 56 CREDITO INFONAVIT
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Writes concept 56 in place on mCONCEPTOS; no value is returned, so callers get
        ' Nothing. A credit type other than 1 to 4 leaves Total as it was.
        Try
            Dim mPERIODO_ As CLS_PERIODO
            mPERIODO_ = mPERIODO
            Dim ANUALES = mANUALES
            Dim TRABAJADOR = mTRABAJADOR
            Dim DiasNomina As Integer
            Dim Dias As Double
            Dim DiasMes As Double
            Dim Amortizacion As Double
            Dim ValorCredito As Double = 0
            Dim Porcentajes() As DataRow
            Dim SMDF As Double
            Dim qBim As Integer


            ' Calendar days of the month the period starts in, e.g. 29 for February in a leap
            ' year. A period spanning two months still uses the first.
            DiasMes = DateTime.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month)
            qBim = 0
            ' One extra day is added only when all of these hold: a 31-day month, a Q or M
            ' period that closes the month, category C, and PagoConfianza on. It is used only
            ' by the non-proportional day count below.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                qBim = 1
            End If


            With mCONCEPTOS("56")

                ' A captured value overrides the calculation. The first nonzero of Cap1, Cap2
                ' and Cap3 wins, all zero gives 0, and Exit Function skips everything below.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    Exit Function
                End If

                ' Tipo_mov_infonavit = 1 forces a zero deduction before any credit type is
                ' looked at.
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    .Total = 0
                    Exit Function
                End If



                'Verificamos que tipo de credito tenemos
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                    'Vemos si el credito es proporcional a las incapacidades
                    If mTRABAJADOR.InfonavitProporcional Then
                        'Calulamos dias habiles
                        Dias = mTRABAJADOR.DiasCalculoInfonavit
                        'Descontamos faltas injustificadas,maternidad y pem
                        Dim strSQL = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        Dim Registros() As DataRow = MOD_TABLAS.gdtFALTAS.Select(strSQL)
                        ' Each absence row counts as one day. The search runs from the credit
                        ' start date to the end of this period, not from the period start.
                        DiasNomina = Registros.Length
                        strSQL = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        Registros = MOD_TABLAS.gdtINCAPACIDADES.Select(strSQL)
                        DiasNomina += Registros.Length
                        Dias -= DiasNomina
                        ' Clamped so that absences beyond the day count give a zero deduction
                        ' rather than a negative one.
                        If Dias <= 0 Then
                            Dias = 0
                        End If
                    Else
                        'DIAS CALENDARIO
                        'Calulamos dias solo por DIAS DE NOMINA
                        Dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        ' qBim is added only on this path; the proportional path above never
                        ' gets the extra day. This count relies on DNOM, DVAC, DIASC, DPEND
                        ' and SEPD already holding this period's totals.
                        Dias = Dias + qBim
                    End If
                    'Obtenemos el valor de credito
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' Types 1 and 4 charge ValorCredito percent of the integrated daily
                        ' salary for each day, e.g. 20 × 400 × 15 / 100 = 1200 for 15 days.
                        ' Grants up to the cutoff in the literal take the percentage from the
                        ' salary-range table; later grants use ValorCredito as it stands.
                        If TRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                            'Obtenermos el valor mensual del SD en veces
                            SMDF = MOD_FUNCIONES.GetSalarioMinimo_(TRABAJADOR, mPERIODO_)
                            ' SD is the integrated salary in multiples of the minimum wage,
                            ' e.g. 450 / 150 = 3. Table ranges exclude the lower bound and
                            ' include the upper, so an SD exactly on a boundary falls in the
                            ' lower range.
                            Dim SD As Double = TRABAJADOR.SueldoIntegrado / SMDF
                            'Buscamos a que rango caera ese SD
                            Porcentajes = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SD & " AND Rango_superior >= " & SD)
                            'Obtenemos el Descto Infonavit
                            If Porcentajes.Length > 0 Then
                                ' Reached only when a range matched; with no match
                                ' ValorCredito stays 0 and the deduction is 0. Values 20, 25
                                ' and 30 pick the column of that name; any other value is
                                ' taken as the percentage itself.
                                If TRABAJADOR.ValorCredito = 20 Then
                                    ValorCredito = Porcentajes(0)("20%")
                                ElseIf TRABAJADOR.ValorCredito = 25 Then
                                    ValorCredito = Porcentajes(0)("25%")
                                ElseIf TRABAJADOR.ValorCredito = 30 Then
                                    ValorCredito = Porcentajes(0)("30%")
                                Else
                                    ValorCredito = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            ValorCredito = mTRABAJADOR.ValorCredito
                        End If
                        'Calculamos el descuento del infonavit
                        .Total = (ValorCredito * (mTRABAJADOR.SueldoIntegrado * Dias)) / 100
                        Amortizacion = mTRABAJADOR.SueldoIntegrado * DiasMes * (ValorCredito / 100)
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' Type 2 treats ValorCredito as a monthly amount spread over the
                        ' calendar days of the month, e.g. 3100 / 31 × 15 = 1500.
                        .Total = (mTRABAJADOR.ValorCredito / DiasMes) * Dias
                        Amortizacion = mTRABAJADOR.ValorCredito
                        Amortizacion = (Amortizacion / 30) * DiasMes
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        'Obtenermos el valor mensual de SMDF

                        SMDF = IIf(TRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        'Calculamos el descuento
                        .Total = ((SMDF * mTRABAJADOR.ValorCredito) * 2) / mPERIODO_.Dias_Bim * Dias
                        Amortizacion = SMDF * mTRABAJADOR.ValorCredito
                        Amortizacion = (Amortizacion / 30) * DiasMes
                    End If
                End If
            End With
        Catch ex As Exception
            ' Errors are shown, not rethrown, so the run goes on with whatever Total held when
            ' the exception occurred.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' 56B REEMBOLSO INFONAVIT 
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim PERIODO = mPERIODO
                Dim TRABAJADOR = mTRABAJADOR
                ' Only a captured Cap1 is used; otherwise Total keeps whatever value it
                ' already had.
                If mCONCEPTOS("56B").Capturado Then
                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' 56A AJUSTE INFONAVIT
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike 56, there is no Capturado check. When all three captures are 0, Total
                ' is left as it was instead of being set to 0.
                If mCONCEPTOS("56A").Cap1 <> 0 Then
                    mCONCEPTOS("56A").Total = mCONCEPTOS("56A").Cap1
                ElseIf mCONCEPTOS("56A").Cap2 <> 0 Then
                    mCONCEPTOS("56A").Total = mCONCEPTOS("56A").Cap2
                ElseIf mCONCEPTOS("56A").Cap3 <> 0 Then
                    mCONCEPTOS("56A").Total = mCONCEPTOS("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 56C COMPLEMENTO INFONAVIT
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' Same rule as 56A: the first nonzero capture wins, and all zero leaves Total
                ' unchanged.
                If mCONCEPTOS("56C").Cap1 <> 0 Then
                    mCONCEPTOS("56C").Total = mCONCEPTOS("56C").Cap1
                ElseIf mCONCEPTOS("56C").Cap2 <> 0 Then
                    mCONCEPTOS("56C").Total = mCONCEPTOS("56C").Cap2
                ElseIf mCONCEPTOS("56C").Cap3 <> 0 Then
                    mCONCEPTOS("56C").Total = mCONCEPTOS("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 58 CUOTA SINDICAL
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim Trabajador = mTRABAJADOR
            Dim ANUALES = mANUALES
            Dim SMZ As Double
            SMZ = gPARAMS02.SalarioMinimoZona

            With CONCEPTOS
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf Trabajador.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (Trabajador.ClaveCompania.Trim <> "001" And Trabajador.ClaveCompania.Trim <> "002" And Trabajador.ClaveCompania.Trim <> "003" And Trabajador.ClaveCompania.Trim <> "004" And Trabajador.ClaveCompania.Trim <> "005" And Trabajador.ClaveCompania.Trim <> "006" And Trabajador.ClaveCompania.Trim <> "012") Or (Trabajador.ClaveCompania.Trim = "005" And (Trabajador.ClaveSucursal.Trim <> "005")) Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf Trabajador.CategoriaFactor.Trim = "S" Then
                    ' Excludes every type starting with SM, not just SMA. Example: 300 × 0.03
                    ' × 15 payroll days = 135.
                    If Trabajador.ClaveCompania.Trim = "001" And (Mid(Trabajador.TipoTrabajador.Trim, 1, 2) <> "SM") Then       'ANTES ERA SMA
                        .Item("58").Total = (Trabajador.SueldoDiario * 0.03) * .Item("DNOM").Total
                    End If
                    If Trabajador.ClaveCompania.Trim = "002" And (Mid(Trabajador.TipoTrabajador.Trim, 1, 2) <> "SM") Then         'ANTES ERA SMA
                        .Item("58").Total = (Trabajador.SueldoDiario * 0.02) * .Item("DNOM").Total
                    End If
                    ' Company 003 also counts vacation and pending days, not only payroll
                    ' days.
                    If Trabajador.ClaveCompania.Trim = "003" Then         'ANTES ERA SMA
                        .Item("58").Total = (Trabajador.SueldoDiario * 0.03) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    End If
                    If Trabajador.ClaveCompania.Trim = "004" And Trabajador.TipoTrabajador.Trim <> "SMA" And PERIODO.IsMesInicio = True Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    ' At month end the fee is charged only if nothing has accumulated this
                    ' month, so a month whose start period was missed still pays it once.
                    If Trabajador.ClaveCompania.Trim = "004" And Trabajador.TipoTrabajador.Trim <> "SMA" And ANUALES("58").AcumuladoMensual = 0 And PERIODO.IsMesFin = True Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    If Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim = "005" And PERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    If Trabajador.ClaveCompania.Trim = "006" Then
                        .Item("58").Total = (Trabajador.SueldoDiario * 0.02) * .Item("DNOM").Total

                    End If
                    If Trabajador.ClaveCompania.Trim = "012" Then
                        ' Half the zone minimum wage every period, with no day count.
                        .Item("58").Total = (SMZ / 2)
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 58A SEGURO VIDA CROC
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim ANUALES = mANUALES
            Dim PERIODO = mPERIODO
            Dim Trabajador = mTRABAJADOR

            With CONCEPTOS
                ' Only companies 009 and 012, category S. Each period charges 34.5. At month
                ' end the charge tops the monthly accumulated amount up to 69, e.g. 34.5
                ' already taken gives 34.5, and none taken gives 69. At month end with 69 or
                ' more already taken, the Else still charges 34.5.
                If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then
                    If Trabajador.CategoriaFactor.Trim = "S" Then
                        If CONCEPTOS("58A").Capturado Then
                            CONCEPTOS("58A").Total = CONCEPTOS("58A").Cap1
                        ElseIf PERIODO.IsMesFin And ANUALES("58A").AcumuladoMensual < 69 Then
                            CONCEPTOS("58A").Total = 69 - (ANUALES("58A").AcumuladoMensual)
                        Else
                            .Item("58A").Total = 34.5
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 58B OTROS DESCUENTOS SINDICAL CROC
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim ANUALES = mANUALES
            Dim PERIODO = mPERIODO
            Dim Trabajador = mTRABAJADOR

            With CONCEPTOS
                ' Same scheme as 58A with 5 per month and 2.5 per period, e.g. 2.5 already
                ' taken gives 2.5 at month end.
                If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then
                    If Trabajador.CategoriaFactor.Trim = "S" Then
                        If CONCEPTOS("58B").Capturado Then
                            CONCEPTOS("58B").Total = CONCEPTOS("58B").Cap1
                        ElseIf PERIODO.IsMesFin And ANUALES("58B").AcumuladoMensual < 5 Then
                            CONCEPTOS("58B").Total = 5 - (ANUALES("58B").AcumuladoMensual)
                        Else
                            .Item("58B").Total = 2.5
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 59 COMEDOR EMPLEADOS
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim SMDF As Double
            SMDF = gPARAMS02.SalarioMinimoDf
            Dim TotalComedor As Double
            TotalComedor = (SMDF * 2) * 1.2
            ' Reset first so an uncaptured worker outside category C ends with 0 instead of a
            ' previous value.
            CONCEPTOS("59").Total = 0
            With mCONCEPTOS
                If .Item("59").Capturado Then
                    ' Cap1 is taken as an amount; Cap2 is multiplied by the Alimentos rate,
                    ' e.g. 10 × 25 = 250.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Category C pays the sum of concepts 40 and 41, so both must be
                        ' calculated before this one.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 60A SEGURO VIDA
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR

            With CONCEPTOS
                ' Reset so that only captured values and S workers of company 005, branch 005,
                ' ever carry this deduction.
                .Item("60A").Total = 0
                If CONCEPTOS("60A").Capturado Then
                    CONCEPTOS("60A").Total = CONCEPTOS("60A").Cap1
                ElseIf Trabajador.CategoriaFactor.Trim = "S" Then
                    If Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim = "005" Then
                        CONCEPTOS("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' 61 ANTICIPO SUELDO
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Trabajador = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            ' Always computed, captured or not: Cap1 days of daily salary plus the Cap2
            ' amount, e.g. 300 × 2 + 500 = 1100. With both captures at 0 the total is 0.
            CONCEPTOS("61").Total = Trabajador.SueldoDiario * CONCEPTOS("61").Cap1 + CONCEPTOS("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' 63 PREST.CAJA AHORRO
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            ' Captured-only concept: Cap1 becomes the total, and an uncaptured concept leaves
            ' Total untouched. Concepts 65, 65B, 65C and 65F follow the same rule.
            If CONCEPTOS("63").Capturado Then
                CONCEPTOS("63").Total = CONCEPTOS("63").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 65 OTRAS DEDUCCIONES
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("65").Capturado Then
                CONCEPTOS("65").Total = CONCEPTOS("65").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 65A GASTOS FUNERALES
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR

            With CONCEPTOS
                If CONCEPTOS("65A").Capturado Then
                    CONCEPTOS("65A").Total = CONCEPTOS("65A").Cap1
                ElseIf Trabajador.CategoriaFactor.Trim = "S" And Trabajador.ClaveCompania.Trim = "001" And Trabajador.TipoTrabajador.Trim <> "SMA" Then
                    CONCEPTOS("65A").Total = 5
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 65B ANTICIPO CAJA CHICA
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("65B").Capturado Then
                CONCEPTOS("65B").Total = CONCEPTOS("65B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 65C DescuentoLlamadas 
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("65C").Capturado Then
                CONCEPTOS("65C").Total = CONCEPTOS("65C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 65F ReposicionTarjeta 
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto Trabajador que se le hara el calculo por la formula </param>
    ''' <param name="mPERIODO">Objeto Periodo </param>
    ''' <param name="mCONCEPTOS">Objeto Coleccion de Conceptos</param>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("65F").Capturado Then
                CONCEPTOS("65F").Total = CONCEPTOS("65F").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " + ex.Message)
        End Try

    End Function

#End Region


End Class
