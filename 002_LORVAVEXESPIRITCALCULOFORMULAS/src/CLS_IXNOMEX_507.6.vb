' Computes a worker's payroll withholding concepts for one period by reading and writing the
' Total, Cap1–Cap3, Capturado, Exento and Gravado fields of concepts looked up by code in
' mCONCEPTOS. The projection methods turn a taxable base into a bracket row from
' CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS and apply "(base − LimiteInferior) × Excedente% +
' CuotaFija", with mANUALES supplying amounts already accumulated in the month. Throughout, a
' manual capture on a concept overrides the computed figure, usually taking the first nonzero of
' Cap1, Cap2, Cap3. Some methods read what others write (51F reads 51J; the Reglamento 86 method
' reads 890Z and 590Z), so call order affects results. Results go into the concept collection
' rather than a return value, and any exception is shown in a message box instead of being
' rethrown, so later steps run on whatever was already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_REPORTES
Imports DBCtx
Imports System.Windows.Forms

Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO

#Region " ISPT "
    ''' <summary>
    ''' PROYECTA RETENCION DE I.S.P.T.
    ''' </summary>
    ''' <remarks>GRAVA EL DEL MES - POR EL REMANENTE DE MESES DEL EJERCICIO</remarks>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim LimiteInferior As Double
                        Dim CuotaFija As Double
                        Dim Excedente As Double
                        Dim Isr As Double

                        Dim Isr113 As Double
                        Dim TI113 As CLS_TABLAS_IMPUESTOS
                        Dim TI114 As CLS_TABLAS_IMPUESTOS
                        Dim TI115 As CLS_TABLAS_IMPUESTOS
                        Dim lFactor As Double
                        Dim Proyecta As Double

                        ' Mensualiza el Ingreso
                        Dim lRemanentes As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                        If lRemanentes <= 0 Then lRemanentes = 1

                        ' Capturas del Mes
                        If .Item("PGR1").Capturado Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            Isr113 = .Item("PGR1").Total
                        Else
                            Isr113 = .Item("PGR1").Total * lRemanentes + mANUALES.Item("PGR1").AcumuladoMensual
                        End If

                        ' Calcula el I.S.P.T
                        If .Item("PGR1").Total > 0 Then
                            TI113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Isr113)
                            TI114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Isr113)
                            TI115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Isr113)

                            ' I.S.R. del Periodo
                            If .Item("IMP1").Capturado Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            Else
                                LimiteInferior = TI113.LimiteInferior
                                CuotaFija = TI113.CuotaFija
                                Excedente = TI113.Excedente / 100.0

                                ' Worked case with illustrative table values: Isr113 = 10000,
                                ' LimiteInferior = 8000, Excedente = 20 (0.20), CuotaFija = 500.
                                ' That gives 2000 × 0.20 + 500 = 900. Subtracting an accumulated
                                ' IMP1 of 300 leaves 600 still owed this month.
                                lFactor = (Isr113 - LimiteInferior) * Excedente
                                Proyecta = lFactor + CuotaFija
                                .Item("IMP1").Total = Proyecta - mANUALES.Item("IMP1").AcumuladoMensual
                            End If

                            ' Credito
                            If .Item("CRED").Capturado Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            Else
                                ' The credit for the month is the CuotaFija of the table-115 row
                                ' for the same monthly base, less credit already applied in
                                ' earlier sequences.
                                lFactor = TI115.CuotaFija
                                .Item("CRED").Total = lFactor - mANUALES.Item("CRED").AcumuladoMensual
                            End If

                            ' Spreads the month's outstanding amounts evenly over the remaining
                            ' sequences. Continuing the example, 600 / 3 = 200 this period.
                            ' Captured IMP1 and CRED values are divided here as well.
                            .Item("IMP1").Total = .Item("IMP1").Total / lRemanentes
                            .Item("CRED").Total = .Item("CRED").Total / lRemanentes
                        Else
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("SUBS").Total = 0
                        End If

                        Isr = .Item("IMP1").Total - .Item("CRED").Total
                        ' A positive net goes to 51 and a negative net to 51A. When IMP1 equals
                        ' CRED exactly, neither concept is touched and both keep their previous
                        ' Totals.
                        If Isr > 0 Then
                            .Item("51").Total = Isr
                            .Item("51A").Total = 0
                        ElseIf Isr < 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = Isr
                        End If

                        ' The capture override takes the first nonzero of Cap1, Cap2, Cap3. If all
                        ' are zero, the computed 51 stays, but 51A is still cleared.
                        If .Item("51").Capturado = True Then
                            If .Item("51").Cap1 <> 0 Then
                                .Item("51").Total = .Item("51").Cap1
                            ElseIf .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            ElseIf .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                            .Item("51A").Total = 0
                        End If

                        ' This check runs after the one for 51. If both concepts are captured, 51A
                        ' wins and 51 ends at zero.
                        If .Item("51A").Capturado = True Then
                            If .Item("51A").Cap1 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap1
                            ElseIf .Item("51A").Cap2 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap2
                            ElseIf .Item("51A").Cap3 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap3
                            End If
                            .Item("51").Total = 0
                        End If

                    End With
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String) As Object
        Try
            ' All work is delegated to CalculaISRNominaIncisoCMixto, which receives the same
            ' worker, period, concept collections and the Operacion string.
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch Ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' SUELDOS ADELANTADOS, tiempo extra, comisiones y fondo de ahorro
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim dynTable As DataTable
                        Dim LimiteInferior As Double
                        Dim CuotaFija As Double
                        Dim Excedente As Double
                        Dim LimiteInferior1 As Double
                        Dim CuotaFija1 As Double
                        Dim Excedente1 As Double
                        Dim Proyecta As Double
                        Dim Proyecta1 As Double


                        Dim Proyecta10 As Double
                        Dim ProyectaSubs As Double

                        Dim CreditoFiscal As Double
                        Dim ProyectaMensual As Double
                        Dim Isr113 As Double

                        Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
                        ' The projection uses a fixed 30.4166 days, whatever
                        ' gPARAMS02.DiasProyecta held on the line above.
                        DiasProyecta = 30.4166

                        ' Days in the period are DNOM plus DPEND. The period taxable amount is
                        ' scaled to a monthly figure. For example, PGR1 = 5000 over 15 days gives
                        ' 5000 / 15 × 30.4166 ≈ 10138.87.
                        Dim Dias = .Item("DNOM").Total + .Item("DPEND").Total
                        Dim PorGravar = .Item("PGR1").Total
                        Dim Por7apoGravar = PorGravar / Dias * DiasProyecta
                        ' Mensualiza el Ingreso
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            PorGravar = .Item("PGR1").Total
                            Por7apoGravar = PorGravar / Dias * DiasProyecta
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            PorGravar = .Item("PGR1").Total
                            Por7apoGravar = PorGravar / Dias * DiasProyecta
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            PorGravar = .Item("PGR1").Total
                            Por7apoGravar = PorGravar / Dias * DiasProyecta
                        End If

                        ' With zero days the scaled figure from the division is discarded, so the
                        ' bracket lookups below receive a base of 0.
                        If Dias = 0 Then Por7apoGravar = 0

                        ' Calcula el I.S.P.T
                        Dim Tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Por7apoGravar)
                        Dim Tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Por7apoGravar)
                        Dim Tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Por7apoGravar)

                        ' I.S.R. del Periodo
                        LimiteInferior = Tabla113.LimiteInferior
                        CuotaFija = Tabla113.CuotaFija
                        Excedente = Tabla113.Excedente / 100.0

                        ' The monthly tax is computed first and then scaled back to the period.
                        ' With the example base, a monthly tax of 1200 over 15 days becomes 1200 /
                        ' 30.4166 × 15 ≈ 591.78.
                        Proyecta = (Por7apoGravar - LimiteInferior) * Excedente + CuotaFija
                        .Item("IMP1").Total = Proyecta / DiasProyecta * Dias
                        If .Item("IMP1").Capturado Then
                            If .Item("IMP1").Cap1 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            ElseIf .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            ElseIf .Item("IMP1").Cap3 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap3
                            End If
                        End If

                        ' Subsidio del Empleo
                        LimiteInferior1 = Tabla114.LimiteInferior
                        CuotaFija1 = Tabla114.CuotaFija
                        Excedente1 = Tabla114.Excedente / 100.0

                        ' The table-114 row gives the base value. SUBS keeps the fraction set by
                        ' gPARAMS02.FactorSubcidio, and SUBN gets the remainder, both prorated to
                        ' the period days. So SUBS + SUBN equals the whole prorated amount.
                        Proyecta1 = (Por7apoGravar - LimiteInferior1) * Excedente * Excedente1 + CuotaFija1
                        ProyectaSubs = Proyecta1 * gPARAMS02.FactorSubcidio
                        .Item("SUBS").Total = ProyectaSubs / DiasProyecta * Dias
                        .Item("SUBN").Total = ((Por7apoGravar - LimiteInferior1) * Excedente * Excedente1 + CuotaFija1 - _
                              ProyectaSubs) / DiasProyecta * Dias

                        ' Subsidio al Empleo
                        Proyecta10 = Tabla115.CuotaFija

                        ' Credito
                        .Item("CRED").Total = Proyecta10 / DiasProyecta * Dias
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If

                        ' The net is IMP1 minus both SUBS and CRED. Unlike d_51_ISPT_Proyecta, an
                        ' exact zero falls to the else branch and sets both 51 and 51A to 0.
                        Dim lISPT = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                        If lISPT > 0 Then
                            .Item("51").Total = lISPT
                            .Item("51A").Total = 0
                        Else
                            .Item("51").Total = 0
                            .Item("51A").Total = lISPT
                        End If

                        If .Item("51").Capturado = True Then
                            If .Item("51").Cap1 <> 0 Then
                                .Item("51").Total = .Item("51").Cap1
                            ElseIf .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            ElseIf .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                        End If

                        ' 51A takes any nonzero capture even when Capturado is False. 51 is left
                        ' as it was, so both can end up nonzero.
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End With
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function
    Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lImpAgui As New CLS_IMPUESTOS
        Dim lImpDif As New CLS_IMPUESTOS
        Dim lImpFal As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim GravadoTotal As Double
                Dim Gravado As Double

                Dim ISPTFALTANTES As Double

                Dim ImpDifPorPeriodo As Double
                Dim ImpDifFaltantes As Double

                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Excedente As Double
                Dim Isr113 As Double

                Dim ImporteAnualSubsidio As Double

                ISPTFALTANTES = 0
                ImpDifFaltantes = 0
                ImpDifPorPeriodo = 0

                Dim DiasProyecta As Integer = 30
                ' The reference monthly base is SueldoDiario × 30. Its tax in lImpAgui is the
                ' baseline that each block below compares against.
                Isr113 = mTRABAJADOR.SueldoDiario * DiasProyecta
                lImpAgui.CalculoReglamento113SinSubsEmp_(Isr113)

                ' 30/Aguinaldo
                ' *** Proyección Manual por 30
                If .Item("30").Reglamento = 86 Then
                    If .Item("51B").Capturado Then
                        ImpDifFaltantes = .Item("51B").Cap1
                    Else
                        Dim Gravado30 As Double = .Item("30").Total - .Item("EX30").Total
                        Dim Gravado30Diario As Double = Gravado30 / 365 * DiasProyecta
                        Dim TotDiasAgui As Double = Isr113 + Gravado30Diario
                        lImpDif.CalculoReglamento113SinSubsEmp_(TotDiasAgui)

                        Dim Dif30 As Double = lImpDif.ISPT - lImpAgui.ISPT
                        Dim DifDiaria30 As Double
                        ' The guard avoids dividing by zero when concept 30 has no gravado amount.
                        If Gravado30Diario <> 0 Then
                            DifDiaria30 = Dif30 / Gravado30Diario
                            ImpDifFaltantes = Gravado30 * DifDiaria30  ' Importe de la Percepcion X Diferencia Diaria
                        Else
                            ImpDifFaltantes = 0
                        End If

                        ' A nonzero Cap1 on a captured 890Z or 590Z cancels the concept-30
                        ' difference. Only that part is affected, not the 21 or 29 parts.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            ImpDifFaltantes = 0
                        End If

                    End If
                Else
                    ImpDifFaltantes = 0
                End If

                ' *** Proyección Manual por 21
                If .Item("21").Reglamento = 86 Then
                    GravadoTotal = .Item("21").Total - .Item("EX21").Total
                    ImporteAnualSubsidio = GravadoTotal / 365 * DiasProyecta
                    Gravado = Isr113 + ImporteAnualSubsidio
                    lImpFal.CalculoReglamento113SinSubsEmp_(Gravado)

                    Dim Dif21 As Double = lImpFal.ISPT - lImpAgui.ISPT

                    Dim DifDiaria21 As Double
                    If ImporteAnualSubsidio <> 0 Then
                        DifDiaria21 = Dif21 / ImporteAnualSubsidio
                        ImpDifPorPeriodo = GravadoTotal * DifDiaria21
                    Else
                        ImpDifPorPeriodo = 0
                    End If
                Else
                    ImpDifPorPeriodo = 0
                End If

                ' Ajuste Diferencias 29 PROPCIONCIONALES
                If .Item("29").Reglamento = 86 Then
                    GravadoTotal = .Item("29").Total
                    ImporteAnualSubsidio = GravadoTotal / 365 * DiasProyecta
                    Gravado = Isr113 + ImporteAnualSubsidio
                    lImpFal.CalculoReglamento113SinSubsEmp_(Gravado)
                    Dim Dif29 As Double = lImpFal.ISPT - lImpAgui.ISPT

                    Dim DifDiaria29 As Double
                    If ImporteAnualSubsidio <> 0 Then
                        DifDiaria29 = Dif29 / ImporteAnualSubsidio
                        ISPTFALTANTES = GravadoTotal * DifDiaria29
                    Else
                        ISPTFALTANTES = 0
                    End If
                Else
                    ISPTFALTANTES = 0
                End If

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' Without a capture, 51B is the sum of the three differences, floored at zero.
                    ' A captured 51B takes Cap1 as it stands, including zero.
                    .Item("51B").Total = ImpDifFaltantes + ImpDifPorPeriodo + ISPTFALTANTES
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

                ' In a period flagged IsEspecial but not IsEspecial2, the regular withholding
                ' concepts are zeroed, so only 51B carries an amount.
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With    ' mCONCEPTOS
        Catch Ex As Exception
            MessageBox.Show("CLS_IXNOMEX_507.d__REGLAMENTO_86_ : " & Ex.Message)
        End Try
    End Function
    Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim lISPTCia As Double = 0
        Dim lImpAgui As New CLS_IMPUESTOS
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With .Item("51C")

                        ' With a capture, 51C takes the first nonzero of Cap1, Cap2, Cap3, or 0 if
                        ' none is set.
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
                        Else
                            ' The base uses the real day count of the month that holds the
                            ' period's start date (28 to 31). The resulting effective rate is ISPT
                            ' / base. Example: SueldoDiario = 500 in a 31-day month gives 15500;
                            ' an ISPT of 1550 gives a rate of 0.1.
                            Dim lDias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim lImporte As Double = mTRABAJADOR.SueldoDiario * lDias
                            lImpAgui.CalculoReglamento113SinSubsEmp_(lImporte)
                            lISPTCia = lImpAgui.ISPT / lImporte

                            Dim lPGR3 = mCONCEPTOS("PGR3").Total
                            ' The rate is applied to PGR3. With the rate above, a PGR3 of 2000
                            ' gives 200 in 51C. A negative product is posted as a positive amount
                            ' in concept 800, and 51C is set to 0.
                            Dim lGravado As Double = lPGR3 * lISPTCia
                            If lGravado < 0 Then
                                mCONCEPTOS("800").Total = lGravado * -1
                                .Total = 0
                            Else
                                .Total = lGravado
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("51D")
                ' The sign of a nonzero Cap1 decides the target: a negative value goes to 890Z as
                ' a positive amount, and a positive value goes to 590Z. A zero Cap1 posts nothing.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If
                    ' The capture is used up. After this, 51D reads as not captured and zero. A
                    ' later call in the same run does nothing, and d_51D_ISR_AJUSTE_ANUAL_ sees no
                    ' capture if it runs afterward.
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & Ex.Message)
        End Try
    End Function
    Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The first nonzero capture wins, with no Capturado check. If all three are zero,
                ' 51B keeps whatever Total was already set.
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function
    Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS

                ' A captured 51C takes Cap1, and zero clears it. Otherwise the Total is built from
                ' the worker's balances.
                If .Item("51C").Capturado Then
                    If .Item("51C").Cap1 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap1
                    Else
                        .Item("51C").Total = 0
                    End If
                Else
                    Dim lSaldo As Double
                    If Not IsNothing(mSALDOS) Then
                        Dim SALDO As CLS_SALDOS

                        ' Each 51C balance adds to the existing Total. The amount added is the
                        ' discount when the balance covers it, or else the whole balance. The
                        ' remainder goes to the concept's Saldo. Example: Saldo 1000 with
                        ' Descuento 300 adds 300 and leaves 700. Saldo 200 with Descuento 300 adds
                        ' 200 and leaves 0. With several matching rows, the Totals add up and
                        ' Saldo keeps the last row's remainder.
                        For Each SALDO In mSALDOS
                            If SALDO.ClaveConcepto = "51C" Then
                                lSaldo = SALDO.Saldo - SALDO.Descuento
                                .Item("51C").Total += IIf(lSaldo > 0, SALDO.Descuento, SALDO.Saldo)
                                .Item("51C").Saldo = IIf(lSaldo > 0, lSaldo, 0)
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "51E SUBSIDIO AL EMPLEO"
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2, Cap3 replaces the Total, regardless of
                ' Capturado. If none is set, the existing Total is kept.
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
#End Region


    Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' When captured, the Total takes Cap1 as it stands. Exento and Gravado are zeroed
                ' on every call, captured or not.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Like the 51B method above, this one applies the same capture-then-zero pattern to concept
    ''' 51C.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This is the same pattern on 51D. It sees a capture only if d_51D_AjusteAnualIspt has not
    ''' already consumed it.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This is the same capture-then-zero pattern on concept 51E.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try
    End Function


    Public Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            Dim dynTable As DataTable
                            Dim SueldoDiario As Double
                            Dim ISPT As Double
                            Dim ISPT2 As Double
                            Dim PorcFaltante As Double
                            Dim SubsidioEmp As Double
                            Dim Proyecta30 As Double
                            Dim Credito As Double
                            Dim CreditoFic As Double
                            Dim CreditoFic2 As Double
                            Dim TablaD As Double
                            Dim Dias As Double
                            Dim TI113 As CLS_TABLAS_IMPUESTOS
                            Dim TI114 As CLS_TABLAS_IMPUESTOS
                            Dim TI115 As CLS_TABLAS_IMPUESTOS
                            'Calculo de Honorarios
                            Dim Honorarios = .Item("01A").Total
                            Dim Proyeccion = Honorarios * 0.1
                            .Item("51G").Total = Proyeccion
                        End With 'mCONCEPTOS
                    End With 'mANUALES
                End With 'mPERIODO
            End With 'mTRABAJADOR
        Catch Ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This is the same capture-then-zero pattern on concept 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This is the same capture-then-zero pattern on concept 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try
    End Function


    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Without a capture, 51J is 16% of 01A, stored as a negative value. For
                    ' example, 01A = 1000 gives −160.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try
    End Function


    Public Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J, with the sign flipped, so a negative 51J gives a positive
                    ' 51F. This depends on 51J already being computed this run. Example: 51J =
                    ' −160 gives 51F ≈ 106.67.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try
    End Function

End Class
