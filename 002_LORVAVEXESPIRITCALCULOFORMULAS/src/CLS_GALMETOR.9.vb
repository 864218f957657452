' Computes payroll deduction concepts for one worker and period by writing the Total of entries in
' the concept collection passed in. Most methods first honor a manually captured value from Cap1,
' Cap2 or Cap3, and otherwise apply a rule built from the worker's category, company and branch
' keys, period flags and the global parameters in gPARAMS02. Some concepts read totals that other
' formulas must already have set: 66 reads 56, 59 reads 40 and 41, and 56 reads the day concepts
' DNOM, DVAC, DIASC, DPEND and SEPD, so the caller's order matters. Month-end and bimester-end
' periods use accumulated values from the annual collection to top a charge up to a fixed amount.
' Each method catches its own exceptions and reports them in a message box instead of rethrowing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_GALMETOR
    Implements I_FORMULARIO
#Region "CONCEPTOS"

#Region "INFONAVIT"
    ''' <summary>
    ''' Computes concept 56 (the INFONAVIT credit discount). It first works out how many days the
    ''' credit covers in this period, then applies the formula for the worker's credit type. A
    ''' captured value overrides all of this, and workers whose INFONAVIT movement is a consult get
    ''' zero.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim DiasDelCreditoInf As Double
            Dim FactorMensual As Double
            Dim TcAutorizado As Double = 0.0
            Dim Dr() As DataRow
            Dim Dr1() As DataRow
            Dim Dias As Integer
            Dim FILTRO As String
            Dim Salarios As Double
            Dim OtrasPercepciones As Double
            Dim TopeSalarial As Double
            Dim FactorUMA As Integer

            '*************************************************************************
            PERIODO = mPERIODO
            ANUALES = mANUALES
            TRABAJADOR = mTRABAJADOR
            ''***********************************************************************************
            FactorMensual = System.DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)
            ' FactorUMA adds one credit day only on the month-end Q or M period of a 31-day month,
            ' for category C workers when PagoConfianza is on. For example, 15 paid days become
            ' 16, which covers the 31st. It is used only in the non-proportional branch.
            FactorUMA = 0
            If (FactorMensual = 31) And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then FactorUMA = 1
            ''***********************************************************************************
            With mCONCEPTOS("56")
                ' For a captured concept the first nonzero of Cap1, Cap2, Cap3 wins, and if all
                ' three are zero the total is zero.
                If .Capturado = True Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    ElseIf Not (.Cap2 = 0) Then
                        .Total = .Cap2
                    ElseIf Not (.Cap3 = 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else ''***********************************************************************************
                    ' Credit types other than the four listed below leave Total unchanged, because
                    ' no branch writes it.
                    If Not (mTRABAJADOR.Tipo_mov_infonavit = TipoDeMovimiento_INFONAVIT.MovimientoConsulta) Then '11/08/2016
                        If mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.VSM Or mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.CUOTAFIJA Or mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.VSMDF Or mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.PORCENTAJE Then ' 13/08/2016
                            If mTRABAJADOR.InfonavitProporcional = True Then
                                ' In proportional mode the days start from the worker's stored
                                ' credit days. One day is subtracted for each absence row of type
                                ' F, O, P, R or S and for each incapacity row of type I, M or T
                                ' dated from the credit start to the period end. For example, 15
                                ' days with 2 absences and 1 incapacity give 12. The result is
                                ' clamped at zero.
                                DiasDelCreditoInf = mTRABAJADOR.DiasCalculoInfonavit
                                ''FALTAS
                                FILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " & _
                                         "(fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                ' Each matching row counts as one day, so the count spans the
                                ' whole time since the credit started, not only this period.
                                Dr = gdtFALTAS.Select(FILTRO)
                                Dias = Dr.Length
                                'incapacidades
                                FILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " & _
                                    "(FECHA>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                    "(tipo in ('I','M','T'))"
                                Dr = gdtINCAPACIDADES.Select(FILTRO)
                                Dias = Dias + Dr.Length
                                DiasDelCreditoInf = DiasDelCreditoInf - Dias
                                If DiasDelCreditoInf <= 0 Then DiasDelCreditoInf = 0
                            Else
                                ' In non-proportional mode the days are the sum of the day
                                ' concepts already computed for this period.
                                DiasDelCreditoInf = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                DiasDelCreditoInf = DiasDelCreditoInf + FactorUMA
                            End If
                            If mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.VSM Or mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.PORCENTAJE Then
                                ' Credits granted on or before 30/1/1998 look up their percentage
                                ' in the discount table; later ones use ValorCredito directly as
                                ' the percentage.
                                If System.DateTime.Compare(TRABAJADOR.FechaOtorgamiento, CDate("30/1/1998")) <= 0 Then
                                    ' CALCULO LA TABLA DEL SAL MINIMO VIGENTE EN EL MOMENTO DEL OTORGAMIENTO DEL CREDITO par que me calcule la multiplicacion la tabla
                                    Salarios = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                                    Dim valores As Double
                                    ' The ratio of the integrated daily wage to the minimum wage
                                    ' selects the table row whose range holds it, with the lower
                                    ' bound exclusive and the upper bound inclusive. For example,
                                    ' a wage of 300 over a minimum of 100 gives a ratio of 3.
                                    valores = TRABAJADOR.SueldoIntegrado / Salarios
                                    Dr1 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & valores & " AND Rango_superior >= " & valores)
                                    If Dr1.Length > 0 Then
                                        ' A credit value of 20, 25 or 30 reads the matching
                                        ' percentage column; any other value is used as is. If no
                                        ' table row matches, TcAutorizado stays 0 and the total
                                        ' becomes 0.
                                        If TRABAJADOR.ValorCredito = 20 Then
                                            TcAutorizado = CDbl(Dr1(0)("20%"))
                                        ElseIf TRABAJADOR.ValorCredito = 25 Then
                                            TcAutorizado = CDbl(Dr1(0)("25%"))
                                        ElseIf TRABAJADOR.ValorCredito = 30 Then
                                            TcAutorizado = CDbl(Dr1(0)("30%"))
                                        Else
                                            TcAutorizado = CDbl(mTRABAJADOR.ValorCredito)
                                        End If
                                    End If
                                Else
                                    TcAutorizado = CDbl(mTRABAJADOR.ValorCredito)
                                End If
                                ' The percentage applies to the integrated wage times the credit
                                ' days. For example, 20 × 400 × 15 / 100 = 1200.
                                .Total = CDbl((TcAutorizado * (CDbl(mTRABAJADOR.SueldoIntegrado * DiasDelCreditoInf))) / 100)
                                ''---------------------------------------------------08-JUN-2005
                                OtrasPercepciones = CDbl(mTRABAJADOR.SueldoIntegrado * FactorMensual * (TcAutorizado / 100))
                                ''---------------------------------------------------08-JUN-2005
                            ElseIf mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.CUOTAFIJA Then
                                ' For a fixed quota, ValorCredito is a monthly amount spread per
                                ' day of the month. For example, 3100 in a 31-day month with 15
                                ' credit days gives 1500.
                                .Total = CDbl(((mTRABAJADOR.ValorCredito / FactorMensual) * DiasDelCreditoInf))
                                OtrasPercepciones = CDbl(mTRABAJADOR.ValorCredito)
                                ' Rescales the monthly quota from a 30-day basis to the actual
                                ' month length.
                                OtrasPercepciones = ((OtrasPercepciones / 30) * FactorMensual)
                            ElseIf mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.VSMDF Then
                                ' Uses the daily UMA as the base when the worker's Aplica_Uma is
                                ' "SI", and otherwise the DF minimum wage.
                                TopeSalarial = IIf(TRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' ValorCredito times the base gives a monthly amount, doubled for
                                ' two months and prorated over the bimester's days. For example, a
                                ' base of 100 with a value of 15 gives 3000 per bimester; over 61
                                ' days with 15 credit days that is about 737.70.
                                .Total = CDbl((TopeSalarial * CDbl(mTRABAJADOR.ValorCredito)) * 2) / PERIODO.Dias_Bim * DiasDelCreditoInf
                                OtrasPercepciones = CDbl(TopeSalarial * CDbl(mTRABAJADOR.ValorCredito))
                                OtrasPercepciones = ((OtrasPercepciones / 30) * FactorMensual)
                            End If
                        End If
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            ' The exception is shown to the user and not rethrown, so the run continues with
            ' whatever Total the concept already held.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56B takes only a captured Cap1; when it is not captured, Total is left as it was.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            ''***********************************************************************************
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            ''***********************************************************************************
            With CONCEPTOS("56B")
                If .Capturado = True Then .Total = .Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56A takes the first nonzero Cap value whether or not it is flagged as captured. When
    ''' all three are zero, Total is left unchanged rather than zeroed.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            ''***********************************************************************************
            With CONCEPTOS("56A")
                If Not (.Cap1 = 0) Then
                    .Total = .Cap1
                ElseIf Not (.Cap2 = 0) Then
                    .Total = .Cap2
                ElseIf Not (.Cap3 = 0) Then
                    .Total = .Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56C follows the same rule as 56A: the first nonzero Cap value wins, and otherwise
    ''' Total is left as it was.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            ''***********************************************************************************
            CONCEPTOS = mCONCEPTOS
            With CONCEPTOS("56C")
                If Not (.Cap1 = 0) Then
                    .Total = .Cap1
                ElseIf Not (.Cap2 = 0) Then
                    .Total = .Cap2
                ElseIf Not (.Cap3 = 0) Then
                    .Total = .Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Computes union dues (concept 58). A captured Cap1 wins. Otherwise a flat parameter amount
    ''' applies or a company-specific rule is chosen.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim SalarioMinimoZona As Double
            ''***********************************************************************************
            With mCONCEPTOS
                '*************************************************************************
                PERIODO = mPERIODO
                TRABAJADOR = mTRABAJADOR
                ANUALES = mANUALES
                SalarioMinimoZona = gPARAMS02.SalarioMinimoZona
                '*************************************************************************
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf (TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (TRABAJADOR.ClaveCompania.Trim <> "001" And TRABAJADOR.ClaveCompania.Trim <> "002" And TRABAJADOR.ClaveCompania.Trim <> "003" And TRABAJADOR.ClaveCompania.Trim <> "004" And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012")) Or (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' Three percent of the daily wage per nominal day, skipping worker types that
                    ' start with SM. For example, 200 × 0.03 × 15 = 90.
                    If TRABAJADOR.ClaveCompania.Trim = "001" And Not Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then .Item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                    If TRABAJADOR.ClaveCompania.Trim = "002" And Not Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then .Item("58").Total = TRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    ' Company 003 also counts vacation and pending days in the base.
                    If TRABAJADOR.ClaveCompania.Trim = "003" Then .Item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    ' Company 004 charges the flat amount at month start. At month end it charges
                    ' only if nothing has accumulated for the month yet, which keeps the month
                    ' from being charged twice.
                    If TRABAJADOR.ClaveCompania.Trim = "004" And Not TRABAJADOR.TipoTrabajador.Trim = "SMA" And PERIODO.IsMesInicio Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    If TRABAJADOR.ClaveCompania.Trim = "004" And Not TRABAJADOR.TipoTrabajador.Trim = "SMA" And ANUALES.Item("58").AcumuladoMensual = 0 And PERIODO.IsMesFin Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ' Company 005 branch 005 charges the flat amount only on the month-end period.
                    If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" And PERIODO.IsMesFin Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    If TRABAJADOR.ClaveCompania.Trim = "006" Then .Item("58").Total = TRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    ' Company 012 charges half the zone minimum wage each period.
                    If TRABAJADOR.ClaveCompania.Trim = "012" Then .Item("58").Total = SalarioMinimoZona / 2
                End If
                '*************************************************************************
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 58A only for category S workers of companies 009 and 012, aiming at 69 per
    ''' month. Non-final periods charge 34.5, and the month-end period charges whatever is still
    ''' missing.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            ''***********************************************************************************
            With mCONCEPTOS
                '*************************************************************************
                CONCEPTOS = mCONCEPTOS
                ANUALES = mANUALES
                PERIODO = mPERIODO
                TRABAJADOR = mTRABAJADOR
                '*************************************************************************
                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        ElseIf PERIODO.IsMesFin And ANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - ANUALES.Item("58A").AcumuladoMensual
                        ElseIf PERIODO.IsMesFin Then
                            .Item("58A").Total = 0
                        Else
                            .Item("58A").Total = 34.5
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 58B follows the same scheme as 58A with a monthly target of 5 and a per-period
    ''' charge of 2.5. For example, if 2.5 has already accumulated, the month end charges the other
    ''' 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            ''***********************************************************************************
            With mCONCEPTOS
                '*************************************************************************
                CONCEPTOS = mCONCEPTOS
                ANUALES = mANUALES
                PERIODO = mPERIODO
                TRABAJADOR = mTRABAJADOR
                '*************************************************************************
                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        ElseIf PERIODO.IsMesFin And ANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - ANUALES.Item("58B").AcumuladoMensual
                        ElseIf PERIODO.IsMesFin Then
                            .Item("58B").Total = 0
                        Else
                            .Item("58B").Total = 2.5
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the staff dining deduction (concept 59).
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim salmin As Double
            Dim Salario As Double
            ''***********************************************************************************
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            salmin = gPARAMS02.SalarioMinimoDf
            Salario = salmin * 2 * 1.2
            ' Resetting first means an uncaptured worker who is not category C ends with zero.
            CONCEPTOS("59").Total = 0
            If CONCEPTOS("59").Capturado Then
                If Not CONCEPTOS("59").Cap1 = 0 Then
                    CONCEPTOS("59").Total = CONCEPTOS("59").Cap1
                ElseIf Not CONCEPTOS("59").Cap2 = 0 Then
                    ' When Cap1 is zero, a nonzero Cap2 is multiplied by the Alimentos parameter.
                    CONCEPTOS("59").Total = CONCEPTOS("59").Cap2 * gPARAMS02.Alimentos
                Else
                    CONCEPTOS("59").Total = 0
                End If
            Else
                ' Category C workers are charged the sum of concepts 40 and 41, which must already
                ' be calculated.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then CONCEPTOS("59").Total = CONCEPTOS("40").Total + CONCEPTOS("41").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 60A is reset to zero, then takes a captured Cap1 or, for category S workers of
    ''' company 005 branch 005, the SeguroVidaSindicato parameter.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            ''***********************************************************************************
            With mCONCEPTOS
                CONCEPTOS = mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            ''***********************************************************************************
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ' This is computed whether or not the concept is captured: Cap1 daily wages plus the
            ' flat amount in Cap2. For example, 250 × 2 + 100 = 600.
            CONCEPTOS("61").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("61").Cap1 + CONCEPTOS("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            ''***********************************************************************************
            CONCEPTOS = mCONCEPTOS
            ' Only a captured Cap1 is used; otherwise Total keeps its previous value.
            If CONCEPTOS("65").Capturado Then CONCEPTOS("65").Total = CONCEPTOS("65").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            ''***********************************************************************************
            With mCONCEPTOS
                CONCEPTOS = mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" And TRABAJADOR.ClaveCompania.Trim = "001" And Not TRABAJADOR.TipoTrabajador.Trim = "SMA" Then
                    .Item("65A").Total = 5.0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            ''***********************************************************************************
            CONCEPTOS = mCONCEPTOS
            ' Only a captured Cap1 is used; otherwise Total keeps its previous value.
            If CONCEPTOS("65B").Capturado Then CONCEPTOS("65B").Total = CONCEPTOS("65B").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            ''***********************************************************************************
            CONCEPTOS = mCONCEPTOS
            ' Only a captured Cap1 is used; otherwise Total keeps its previous value.
            If CONCEPTOS("65C").Capturado Then CONCEPTOS("65C").Total = CONCEPTOS("65C").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            ''***********************************************************************************
            CONCEPTOS = mCONCEPTOS
            ' Only a captured Cap1 is used; otherwise Total keeps its previous value.
            If CONCEPTOS("65F").Capturado Then CONCEPTOS("65F").Total = CONCEPTOS("65F").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the housing insurance concept 66, which is charged only when concept 56 has a
    ''' nonzero total, so 56 must run first.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            ''***********************************************************************************
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            If Not CONCEPTOS("56").Total = 0 Then
                If CONCEPTOS("66").Capturado Then
                    ' The first nonzero Cap value wins. If all are zero, Cap1 is used, which
                    ' yields zero.
                    If Not CONCEPTOS("66").Cap1 = 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    ElseIf Not CONCEPTOS("66").Cap2 = 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap2
                    ElseIf Not CONCEPTOS("66").Cap3 = 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap3
                    Else
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    End If
                Else
                    ' The yearly policy amount is spread across the bimester. Each period charges
                    ' the policy divided by the number of periods, and the bimester-end period
                    ' charges what remains. For example, a policy of 30 over 4 periods charges 7.5
                    ' each; after 22.5 has accumulated the end charges 7.5.
                    If (ANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit) Then
                        If PERIODO.IsBimestreFin Then
                            CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES("66").AcumuladoBimestral
                        Else
                            CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit / PERIODO.PeriodosBimestre
                        End If
                    Else
                        ' Once the bimester's accumulation reaches the policy amount, no further
                        ' charge is made.
                        CONCEPTOS("66").Total = 0
                    End If
                End If
            Else
                CONCEPTOS("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
