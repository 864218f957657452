' Calculates payroll tax, subsidy, credit and VAT concepts for one worker and period by reading
' and writing Total, Cap1 to Cap3, Capturado, Saldo, Exento and Gravado on the concept collection
' passed in, keyed by concept code. Most methods compute a value and then let a captured amount
' replace it, taking the first nonzero of Cap1, Cap2, Cap3; some check Capturado first and others
' do not. Several methods read totals that others write (IMP1, SUBS and CRED feed 51 and 51A; 51J
' feeds 51F; PGR1 is rewritten before it is projected), so the caller's order of calls decides
' which values are current. Every method catches its own exceptions, shows a message box and
' returns normally without setting a return value, so anything written before the failure stays in
' the collection.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Passes all inputs, including the Operacion string, straight to the shared module routine;
    ''' this method only adds error reporting with its own name in the message.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the period's withholding for concepts IMP1, SUBS, SUBN, CRED, 51 and 51A from the
    ''' gross in PGR1, prorated between a monthly projection and the days actually paid. It writes
    ''' into the shared collection, so its results replace anything those concepts held before.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim bTRABAJADOR As CLS_TRABAJADORc
        Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim bPERIODO As CLS_PERIODO
        Dim TBL_TABLAS As DataTable
        Dim SBC01 As Double
        Dim LIM_INF As Double
        Dim CUOT_FIJA As Double
        Dim EXCEDENTE As Double
        Dim ISR_OCASIONAL As Double
        Dim LIM_INF2 As Double
        Dim CUOT_FIJA2 As Double
        Dim EXCEDENTE2 As Double
        Dim ISR As Double
        Dim SUBS As Double
        Dim FACTOR_SUBSIDIO As Double
        Dim DIAS_PROYEC As Double
        Dim DIAS_PERIODO As Double
        Dim LIM_CTE_CRED As Double
        Dim CUOT_FIJA_CRED As Double
        Dim BRUTO_DIARIO As Double
        Dim BRUTO_MENSUAL As Double
        Try
            bTRABAJADOR = mTRABAJADOR
            bCONCEPTOS = mCONCEPTOS
            bPERIODO = mPERIODO
            DIAS_PROYEC = gPARAMS02.DiasProyecta
            DIAS_PROYEC = 30.4166
            ' Days paid plus pending days; every monthly figure below is scaled back to the period
            ' by dividing by DIAS_PROYEC and multiplying by this count.
            DIAS_PERIODO = bCONCEPTOS("DNOM").Total + bCONCEPTOS("DPEND").Total

            ' BRUTO_DIARIO holds the period gross projected to DIAS_PROYEC days, not a per-day
            ' figure. Example: 7,500 over 15 days becomes 7,500 / 15 * 30.4166 = 15,208.30. When
            ' DNOM + DPEND is 0, the projection is set to 0 once the captured values are
            ' applied.
            BRUTO_DIARIO = bCONCEPTOS("PGR1").Total / DIAS_PERIODO * DIAS_PROYEC

            ' A captured gross replaces PGR1's Total in the collection itself, not just locally,
            ' so later readers of PGR1 see the captured amount; the first nonzero of Cap1, Cap2,
            ' Cap3 wins and Capturado is not checked.
            If bCONCEPTOS("PGR1").Cap1 <> 0 Then
                bCONCEPTOS("PGR1").Total = bCONCEPTOS("PGR1").Cap1
                BRUTO_DIARIO = bCONCEPTOS("PGR1").Total / DIAS_PERIODO * DIAS_PROYEC
            ElseIf bCONCEPTOS("PGR1").Cap2 <> 0 Then
                bCONCEPTOS("PGR1").Total = bCONCEPTOS("PGR1").Cap2
                BRUTO_DIARIO = bCONCEPTOS("PGR1").Total / DIAS_PERIODO * DIAS_PROYEC
            ElseIf bCONCEPTOS("PGR1").Cap3 <> 0 Then
                bCONCEPTOS("PGR1").Total = bCONCEPTOS("PGR1").Cap3
                BRUTO_DIARIO = bCONCEPTOS("PGR1").Total / DIAS_PERIODO * DIAS_PROYEC
            End If
            ' Double division by zero does not raise an exception but yields NaN or infinity, so
            ' without this reset a zero day count would send a non-numeric value into the table
            ' lookups instead of reaching the Catch.
            If DIAS_PERIODO = 0 Then BRUTO_DIARIO = 0

            Dim TablaISPT As CLS_TABLAS_IMPUESTOS
            Dim TablaSUBSDIO As CLS_TABLAS_IMPUESTOS
            ' All three table rows are chosen by the same projected monthly gross; the ISR row
            ' supplies the bracket for IMP1, the second supplies the subsidy row, and the third is
            ' used only for its fixed fee in CRED.
            TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BRUTO_DIARIO)
            TablaSUBSDIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BRUTO_DIARIO)
            Dim TablaSubsidioInfonavit = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BRUTO_DIARIO)

            LIM_INF = TablaISPT.LimiteInferior
            CUOT_FIJA = TablaISPT.CuotaFija
            EXCEDENTE = TablaISPT.Excedente / 100

            ' Monthly tax is the amount above the bracket's lower limit times the marginal rate,
            ' plus the bracket's fixed fee. Example with a row of limit 10,000, rate 21.36 and fee
            ' 1,000: (15,208.30 - 10,000) * 0.2136 + 1,000 = 2,112.49.
            ISR_OCASIONAL = ((BRUTO_DIARIO - LIM_INF) * EXCEDENTE) + CUOT_FIJA

            ' Prorates the monthly tax to the period; continuing the example, 2,112.49 / 30.4166 *
            ' 15 is about 1,041.78.
            bCONCEPTOS("IMP1").Total = ((ISR_OCASIONAL / DIAS_PROYEC) * DIAS_PERIODO)

            ' Unlike PGR1 and CRED, IMP1 takes a captured amount only when Capturado is set.
            If bCONCEPTOS("IMP1").Capturado = True Then
                If bCONCEPTOS("IMP1").Cap1 <> 0 Then
                    bCONCEPTOS("IMP1").Total = bCONCEPTOS("IMP1").Cap1
                ElseIf bCONCEPTOS("IMP1").Cap2 <> 0 Then
                    bCONCEPTOS("IMP1").Total = bCONCEPTOS("IMP1").Cap2
                ElseIf bCONCEPTOS("IMP1").Cap3 <> 0 Then
                    bCONCEPTOS("IMP1").Total = bCONCEPTOS("IMP1").Cap3
                End If
            End If

            LIM_INF2 = TablaSUBSDIO.LimiteInferior
            CUOT_FIJA2 = TablaSUBSDIO.CuotaFija
            EXCEDENTE2 = TablaSUBSDIO.Excedente / 100
            FACTOR_SUBSIDIO = gPARAMS02.FactorSubcidio
            ' SUBS keeps FACTOR_SUBSIDIO of the monthly amount built from the subsidy row, then
            ' prorates it to the period on the next line.
            SUBS = (((BRUTO_DIARIO - LIM_INF2) * EXCEDENTE * EXCEDENTE2) + CUOT_FIJA2) * FACTOR_SUBSIDIO
            bCONCEPTOS("SUBS").Total = SUBS / DIAS_PROYEC * DIAS_PERIODO

            ' SUBN is the part of the same monthly amount that the factor leaves out, so SUBS plus
            ' SUBN always rebuilds the full amount. Example: an amount of 400 with a factor of 0.6
            ' gives 240 monthly in SUBS and 160 in SUBN, before both are prorated.
            bCONCEPTOS("SUBN").Total = ((((BRUTO_DIARIO - LIM_INF2) * EXCEDENTE * EXCEDENTE2) + CUOT_FIJA2) - SUBS) / DIAS_PROYEC _
                                       * DIAS_PERIODO

            CUOT_FIJA_CRED = TablaSubsidioInfonavit.CuotaFija
            ' CRED takes only the fixed fee of its table row, prorated by days, and a captured
            ' amount in Cap1 to Cap3 replaces it without checking Capturado.
            bCONCEPTOS("CRED").Total = CUOT_FIJA_CRED / DIAS_PROYEC * DIAS_PERIODO
            If bCONCEPTOS("CRED").Cap1 <> 0 Then
                bCONCEPTOS("CRED").Total = bCONCEPTOS("CRED").Cap1
            ElseIf bCONCEPTOS("CRED").Cap2 <> 0 Then
                bCONCEPTOS("CRED").Total = bCONCEPTOS("CRED").Cap2
            ElseIf bCONCEPTOS("CRED").Cap3 <> 0 Then
                bCONCEPTOS("CRED").Total = bCONCEPTOS("CRED").Cap3
            End If

            ' Nets the period tax against SUBS and CRED after all captures are applied. Example:
            ' IMP1 1,041.78, SUBS 200, CRED 300 give 541.78 in 51; with CRED 1,200 the result is
            ' -358.22 and goes into 51A with its negative sign kept.
            Dim NETO = bCONCEPTOS("IMP1").Total - (bCONCEPTOS("SUBS").Total + bCONCEPTOS("CRED").Total)
            ' Exactly one of 51 and 51A carries the net amount; a net of exactly zero takes the
            ' Else branch and leaves both at 0.
            If NETO > 0 Then
                bCONCEPTOS("51").Total = NETO
                bCONCEPTOS("51A").Total = 0
            Else
                bCONCEPTOS("51").Total = 0
                bCONCEPTOS("51A").Total = NETO
            End If

            ' Concept 51 accepts a capture only when Capturado is set, while 51A below accepts any
            ' nonzero capture, so a captured 51A can sit alongside a computed 51.
            If bCONCEPTOS("51").Capturado = True Then
                If bCONCEPTOS("51").Cap1 <> 0 Then
                    bCONCEPTOS("51").Total = bCONCEPTOS("51").Cap1
                ElseIf bCONCEPTOS("51").Cap2 <> 0 Then
                    bCONCEPTOS("51").Total = bCONCEPTOS("51").Cap2
                ElseIf bCONCEPTOS("51").Cap3 <> 0 Then
                    bCONCEPTOS("51").Total = bCONCEPTOS("51").Cap3
                End If

            End If

            If bCONCEPTOS("51A").Cap1 <> 0 Then
                bCONCEPTOS("51A").Total = bCONCEPTOS("51A").Cap1
            ElseIf bCONCEPTOS("51A").Cap2 <> 0 Then
                bCONCEPTOS("51A").Total = bCONCEPTOS("51A").Cap2
            ElseIf bCONCEPTOS("51A").Cap3 <> 0 Then
                bCONCEPTOS("51A").Total = bCONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            ' The worker's key is read from the local copy assigned at the top of the Try, so the
            ' message names the worker whose calculation failed.
            MessageBox.Show("d_51_ISPT_SA_ (" & bTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B, the extra tax that concepts 30, 21 and 29 add when their Reglamento is 86. It
    ''' takes the tax on a 30-day salary base, then for each concept adds a 30/365 share of its
    ''' taxable amount to that base and divides the tax increase by that share to get a marginal
    ''' rate. The rate is applied to the concept's full taxable amount. At the end it clears the
    ''' ordinary withholding concepts in some special periods.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim BaseISRTrabajadorFinAnio As Double
        Dim BaseISRTrabajadorCalculo As Double
        Dim ISRTrabajaddorCalculo As Double
        Dim IFast_Pend_TOT_CAL As Double
        Dim IFast_Pend_dia As Double
        Dim IFixed_Pend_dia As Double
        Dim IFixed_Pend_mens2 As Double
        Dim IFast_TOT_CAL As Double
        Dim IFast_dia As Double
        Dim IFast_mens As Double
        Dim IFixed_dia As Double
        Dim IFixed_mens As Double
        Dim DIASBASE As Integer
        Dim ISRFijo0 As New CLS_IMPUESTOS
        Dim ISRFijoPendiente As New CLS_IMPUESTOS
        Dim ISRFijo As New CLS_IMPUESTOS
        Try
            bCONCEPTOS = mCONCEPTOS
            IFixed_mens = 0
            IFixed_Pend_mens2 = 0
            IFast_mens = 0
            DIASBASE = 30
            ' The same 30-day base and its tax in ISRFijo0 serve as the reference for all three
            ' concepts, so each concept's extra tax is measured alone and not stacked on the
            ' others.
            BaseISRTrabajadorFinAnio = mTRABAJADOR.SueldoDiario * DIASBASE
            ISRFijo0.CalculoReglamento113SinSubsEmp_(BaseISRTrabajadorFinAnio)
            If bCONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B replaces the concept 30 share with Cap1; the final total below
                ' also takes Cap1 outright when 51B is captured.
                If bCONCEPTOS("51B").Capturado Then
                    IFixed_Pend_mens2 = bCONCEPTOS("51B").Cap1
                Else
                    ' Concept 30 is taxed net of its exempt part EX30. Example: daily salary 500
                    ' gives a base of 15,000; a taxable 7,300 adds 7,300 / 365 * 30 = 600. If the
                    ' tax rises from 2,000 to 2,128, the rate is 128 / 600 = 0.2133 and the share
                    ' is 7,300 * 0.2133 = 1,557.33.
                    IFast_Pend_TOT_CAL = bCONCEPTOS("30").Total - bCONCEPTOS("EX30").Total
                    IFast_Pend_dia = IFast_Pend_TOT_CAL / 365 * DIASBASE
                    BaseISRTrabajadorCalculo = BaseISRTrabajadorFinAnio + IFast_Pend_dia
                    ISRFijoPendiente.CalculoReglamento113SinSubsEmp_(BaseISRTrabajadorCalculo)
                    ISRTrabajaddorCalculo = ISRFijoPendiente.ISPT - ISRFijo0.ISPT
                    ' A zero monthly share means nothing is taxable, and this guard skips the
                    ' division that would otherwise give NaN.
                    If IFast_Pend_dia <> 0 Then
                        IFixed_Pend_dia = ISRTrabajaddorCalculo / IFast_Pend_dia
                        IFixed_Pend_mens2 = IFast_Pend_TOT_CAL * IFixed_Pend_dia
                    Else
                        IFixed_Pend_mens2 = 0
                    End If
                    ' The concept 30 share is dropped when either 890Z or 590Z is captured and
                    ' either has a nonzero Cap1; the two tests can be met by different concepts.
                    If (bCONCEPTOS("890Z").Capturado Or bCONCEPTOS("590Z").Capturado) And (bCONCEPTOS("890Z").Cap1 <> 0 Or bCONCEPTOS("590Z").Cap1 <> 0) Then
                        IFixed_Pend_mens2 = 0
                    End If
                End If
            Else
                IFixed_Pend_mens2 = 0
            End If

            If bCONCEPTOS("21").Reglamento = 86 Then
                ' Concept 21 follows the same steps as concept 30, net of its exempt part EX21.
                IFast_TOT_CAL = bCONCEPTOS("21").Total - bCONCEPTOS("EX21").Total
                IFast_dia = IFast_TOT_CAL / 365 * DIASBASE
                BaseISRTrabajadorCalculo = BaseISRTrabajadorFinAnio + IFast_dia
                ISRFijo.CalculoReglamento113SinSubsEmp_(BaseISRTrabajadorCalculo)
                ISRTrabajaddorCalculo = ISRFijo.ISPT - ISRFijo0.ISPT
                If IFast_dia <> 0 Then
                    IFixed_dia = ISRTrabajaddorCalculo / IFast_dia
                    IFast_mens = IFast_TOT_CAL * IFixed_dia
                Else
                    IFast_mens = 0
                End If
            Else
                IFast_mens = 0
            End If
            If bCONCEPTOS("29").Reglamento = 86 Then
                ' Concept 29 uses its whole Total with no exempt amount subtracted, and the same
                ' ISRFijo instance used for concept 21 is run again with the new base before its
                ' ISPT is read.
                IFast_TOT_CAL = bCONCEPTOS("29").Total
                IFast_dia = IFast_TOT_CAL / 365 * DIASBASE
                BaseISRTrabajadorCalculo = BaseISRTrabajadorFinAnio + IFast_dia
                ISRFijo.CalculoReglamento113SinSubsEmp_(BaseISRTrabajadorCalculo)
                ISRTrabajaddorCalculo = ISRFijo.ISPT - ISRFijo0.ISPT
                If IFast_dia <> 0 Then
                    IFixed_dia = ISRTrabajaddorCalculo / IFast_dia
                    IFixed_mens = IFast_TOT_CAL * IFixed_dia
                Else
                    IFixed_mens = 0
                End If

            Else
                IFixed_mens = 0
            End If

            If bCONCEPTOS("51B").Capturado Then
                bCONCEPTOS("51B").Total = bCONCEPTOS("51B").Cap1
            Else
                ' Adds the three shares; a negative sum, which a tax decrease at a higher base
                ' could produce, is stored as 0.
                bCONCEPTOS("51B").Total = IFixed_Pend_mens2 + IFast_mens + IFixed_mens

                If bCONCEPTOS("51B").Total < 0 Then
                    bCONCEPTOS("51B").Total = 0
                End If
            End If

            ' In a period flagged IsEspecial but not IsEspecial2 the ordinary withholding concepts
            ' are zeroed, leaving 51B as the tax for the period; this holds only if d_51_ISPT_SA_
            ' is not run after this method.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                bCONCEPTOS("51A").Total = 0
                bCONCEPTOS("51").Total = 0
                bCONCEPTOS("IMP1").Total = 0
                bCONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_INS.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51C by applying the worker's average tax rate for a full calendar month to the
    ''' total of PGR3, unless 51C is captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim DIASMES As Integer
        Dim BaseISRTrabajador As Double
        Dim Tasa As Double = 0
        Dim R79 As Double
        Dim ISR_Fijo As New CLS_IMPUESTOS
        Try

            ' A captured 51C takes the first nonzero of Cap1 to Cap3 and, unlike most methods
            ' here, is reset to 0 when all three are zero.
            With mCONCEPTOS("51C")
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
                    ' The base uses the real length of the month of the period's start date.
                    ' Example: daily salary 500 in a 28-day month gives 14,000; tax of 1,800 on
                    ' that gives a rate of 0.12857, and a PGR3 of 5,000 gives 642.86.
                    DIASMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    BaseISRTrabajador = mTRABAJADOR.SueldoDiario * DIASMES
                    ISR_Fijo.CalculoReglamento113SinSubsEmp_(BaseISRTrabajador)
                    Tasa = ISR_Fijo.ISPT / BaseISRTrabajador
                    Dim PGR3 = mCONCEPTOS("PGR3").Total

                    R79 = PGR3 * Tasa
                    ' A negative result, which only a negative PGR3 can give since the rate comes
                    ' from tax over base, is moved to concept 800 as a positive amount and 51C is
                    ' left at 0.
                    If R79 < 0 Then
                        mCONCEPTOS("800").Total = R79 * -1
                        .Total = 0
                    Else
                        .Total = R79
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Turns a captured 51D amount into a one-time entry: a negative Cap1 becomes a positive Total
    ''' in 890Z and a positive Cap1 becomes a Total in 590Z. Example: Cap1 -1,250 puts 1,250 in
    ''' 890Z. The existing Total of the target concept is replaced, not added to.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim concepto = mCONCEPTOS("51D")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    If concepto.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = concepto.Cap1 * -1
                    ElseIf concepto.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = concepto.Cap1
                    End If
                End If
                ' Clearing every field and Capturado consumes the capture, so a second call does
                ' nothing until 51D is captured again; a captured Cap1 of 0 still gets cleared
                ' without writing 890Z or 590Z.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False

            End If


        Catch Ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies a capture to 51B without checking Capturado; if Cap1 to Cap3 are all zero, the
    ''' existing Total, such as one set by the Reglamento 86 routine, is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            bCONCEPTOS = mCONCEPTOS
            If bCONCEPTOS("51B").Cap1 <> 0 Then
                bCONCEPTOS("51B").Total = bCONCEPTOS("51B").Cap1
            ElseIf bCONCEPTOS("51B").Cap2 <> 0 Then
                bCONCEPTOS("51B").Total = bCONCEPTOS("51B").Cap2
            ElseIf bCONCEPTOS("51B").Cap3 <> 0 Then
                bCONCEPTOS("51B").Total = bCONCEPTOS("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C from a captured Cap1, otherwise from outstanding balances in mSALDOS. For each
    ''' balance of concept 51C it takes the installment if more than that is owed, or the whole
    ''' balance if not, and records what remains.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim bSaldo As CLS_SALDOS
        Dim DiferenciaSAldoPD As Double
        Try


            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    ' When captured, Cap2 and Cap3 are ignored and a zero Cap1 clears the total.
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection, an uncaptured 51C keeps whatever Total it already
                ' had.
                If Not mSALDOS Is Nothing Then
                    For Each bSaldo In mSALDOS
                        If bSaldo.ClaveConcepto = "51C" Then
                            'tengo un saldo 
                            DiferenciaSAldoPD = bSaldo.Saldo - bSaldo.Descuento
                            ' Each matching balance adds to the existing Total rather than
                            ' replacing it. Example: balance 1,000 with installment 300 adds 300
                            ' and leaves 700; balance 200 with installment 300 adds 200 and leaves
                            ' 0. When several balances match, Saldo keeps only the last one's
                            ' remainder.
                            mCONCEPTOS("51C").Total += IIf(DiferenciaSAldoPD > 0, bSaldo.Descuento, bSaldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(DiferenciaSAldoPD > 0, DiferenciaSAldoPD, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies a capture to 51E without checking Capturado; with no nonzero capture the Total is
    ''' left untouched. The other 51E method below also writes this concept, so whichever runs last
    ''' decides it.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            bCONCEPTOS = mCONCEPTOS
            With bCONCEPTOS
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
    ''' <summary>
    ''' A captured 51B takes Cap1 only, ignoring Cap2 and Cap3; when not captured the Total is left
    ''' as it is. Exento and Gravado are reset on every call.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            bCONCEPTOS = mCONCEPTOS
            With bCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C takes Cap1 alone; otherwise the Total stays as earlier routines left it.
    ''' Exento and Gravado are zeroed whether or not a capture exists.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            bCONCEPTOS = mCONCEPTOS
            With bCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51D takes Cap1 alone and Exento and Gravado are always zeroed.
    ''' d_51D_AjusteAnualIspt clears Capturado, so if it runs first this method finds nothing
    ''' captured.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            bCONCEPTOS = mCONCEPTOS
            With bCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51E takes Cap1 alone, overriding the value from d_51E_ComplementoSubsidioEmpleo
    ''' if this runs later. Exento and Gravado are always reset.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            bCONCEPTOS = mCONCEPTOS
            With bCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Withholds a flat 10 percent of 01A's Total into 51G, with no capture override; for example,
    ''' 20,000 gives 2,000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim bTRABAJADOR As CLS_TRABAJADORc
        Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim bPERIODO As CLS_PERIODO
        Dim bManual As CLS_COLLECTION_CONCEPTOS
        Dim TBL_TABLAS As DataTable
        Dim SBC01 As Double
        Dim LIM_INF As Double
        Dim CUOT_FIJA As Double
        Dim EXCEDENTE As Double
        Dim ISR_OCASIONAL As Double
        Dim LIM_INF2 As Double
        Dim CUOT_FIJA2 As Double
        Dim EXCEDENTE2 As Double
        Dim ISR As Double
        Dim SUBS As Double
        Dim FACTOR_SUBSIDIO As Double
        Dim DIAS_PROYEC As Double
        Dim DIAS_PERIODO As Double
        Dim LIM_CTE_CRED As Double
        Dim CUOT_FIJA_CRED As Double
        Dim SALDO_AFAVOR As Double
        Dim BRUTO_DIARIO As Double
        Dim BRUTO_MENSUAL As Double
        Try
            bTRABAJADOR = mTRABAJADOR
            bCONCEPTOS = mCONCEPTOS
            bPERIODO = mPERIODO
            bManual = mANUALES
            Dim base = bCONCEPTOS("01A").Total
            Dim ISR_RES = base * 0.1
            bCONCEPTOS("51G").Total = ISR_RES
        Catch Ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & Ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured 51H takes Cap1 alone; with no capture the Total is not calculated or changed
    ''' here. Exento and Gravado are always cleared.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            bCONCEPTOS = mCONCEPTOS
            With bCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51I takes Cap1 alone; otherwise the Total is kept. Exento and Gravado are zeroed
    ''' on each call.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            bCONCEPTOS = mCONCEPTOS
            With bCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, 51J is 16 percent of 01A stored as a negative amount; for example, 20,000
    ''' gives -3,200. A captured 51J takes Cap1 alone.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            bCONCEPTOS = mCONCEPTOS
            With bCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Without a capture, 51F is two thirds of 51J with the sign flipped; a 51J of -3,200 gives
    ''' 2,133.33. This reads 51J's current Total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first in
    ''' the same pass or a stale 51J is used.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            bCONCEPTOS = mCONCEPTOS
            With bCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
