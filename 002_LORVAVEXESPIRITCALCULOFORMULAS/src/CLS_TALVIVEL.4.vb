' Computes individual payroll concepts for one worker and one period. Every function reads and
' writes entries of the concept collection passed in as mCONCEPTOS, keyed by code strings. The p_
' functions set their concept's Total, Exento and Gravado, and add the taxable part to the running
' "PGR1" total, so they must run before any d_51 variant reads "PGR1" as its taxable base. The
' d_51 variants write "IMP1", "CRED" and the net result in "51" or "51A"; d_51x writes "51B" from
' concepts "31" and "31A". Manual captures (Capturado, Cap1 to Cap3) override computed values, and
' each function catches its own errors and shows them in a message box. Option Strict Off is what
' allows the Object results of IIf, and these functions without a return type, to be used without
' casts.
Option Strict Off

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.INTERFAZ

Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "45" from the days in "DVIG", "DVAC" and "DIASC", caps it, rounds it to a
    ''' whole amount and splits it into exempt and taxable parts. It returns Nothing: its only
    ''' result is the changes to mCONCEPTOS, which are also added to the shared "EXEN" and "PGR1"
    ''' totals.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCX As CLS_COLLECTION_CONCEPTOS, TOTAL_DIAS_DESP As Integer, SMDF As Double, DESP_TRAB As Double
        Dim MAXIMO_ISR As Double, PRIMAS As Double, AGUINALDO_PRIMAS As Double, DesPago As DataTable, vTrabajado As DataTable
        Dim AguinaldoExento As Integer, PrimaExento As Integer, vBase As Integer
        Dim FI As Date, FF As Date, FMes As Date, iSDVAC As Integer, TSUELDOS As Integer, AISPT As Double, TISPT As Double
        Dim ISPT As Double, IMPMEN As Double, AMEN As Double, ATANTO As Double, TANTO As Double, ARESTO As Double, RESTO
        Dim VL_EXENTO As Double, CONSTANTE As Double = 377, IMPORTE_A_APLICAR As Double
        Dim vCURR As Integer, vMENS As Integer, MSUM As Integer, vPRIM As Integer, iSUELDO As Double, iISPT As Double
        Dim DiasMes As Integer, PREISR As Double, ARCHIVO As String, mParams As CLS_PARAMS02, mPARAMs11 As CLS_PARAMS11
        Dim DIAS_MES As Integer, vIncapaci As DataTable, TIP_INCAP As String, DIAS_APAG As Integer, TOT_ISR_BASE As Double
        Dim mPER As CLS_PERIODO, vTrabajador As CLS_TRABAJADORc

        Try
            mPER = mPERIODO
            vTrabajador = mTRABAJADOR

            With mCONCEPTOS
                ' Each of the three day counts must exist in the collection, or Item fails and
                ' control jumps to the Catch block.
                TOTAL_DIAS_DESP = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total

                SMDF = gPARAMS02.salariominimodf

                ' The two steps give the cap SMDF × 0.4 per day times the days. With SMDF 100 and
                ' 15 days this is 100×30×0.4 = 1200, then 1200/30×15 = 600.
                MAXIMO_ISR = SMDF * 30 * 0.4
                MAXIMO_ISR = (MAXIMO_ISR / 30) * TOTAL_DIAS_DESP

                ' A captured amount uses Cap1 only, and a Cap1 equal to Nothing leaves 0. The
                ' computed path runs only when nothing was captured.
                If .Item("45").Capturado = True Then
                    If .Item("45").Cap1 <> Nothing Then
                        DESP_TRAB = .Item("45").Cap1
                    Else
                        DESP_TRAB = 0
                    End If
                Else
                    Dim FACTOR_VDD As Double
                    ' Only a trimmed category of exactly "S" selects valesdespensaSP; any other
                    ' value, including empty, selects ValesDespensaCP.
                    If vTrabajador.CategoriaFactor.Trim = "S" Then
                        FACTOR_VDD = gPARAMS02.valesdespensaSP
                    Else
                        FACTOR_VDD = gPARAMS02.ValesDespensaCP
                    End If

                    ' For example, SueldoDiario 200 × 15 days × factor 0.1 = 300.
                    DESP_TRAB = vTrabajador.SueldoDiario * TOTAL_DIAS_DESP * FACTOR_VDD
                End If

                ' The cap applies to captured amounts as well as computed ones.
                If DESP_TRAB > MAXIMO_ISR Then DESP_TRAB = MAXIMO_ISR

                ' A fraction above .5 rounds up and anything else is dropped. For example, 300.6
                ' becomes 301, while 300.5 and 300.2 both become 300.
                If DESP_TRAB - Fix(CDec(DESP_TRAB)) > 0.5 Then
                    DESP_TRAB = Fix(CDec(DESP_TRAB)) + 1
                Else
                    DESP_TRAB = Fix(CDec(DESP_TRAB))
                End If

                ' This rounded value is stored before the exempt part is taken, so rounding can
                ' push Total just above MAXIMO_ISR.
                .Item("45").Total = DESP_TRAB
                '   Calculo exento

                ISPT = IIf(.Item("45").Total <= MAXIMO_ISR, .Item("45").Total, MAXIMO_ISR)

                ' The exempt part is the lesser of Total and the cap, and it is usually the whole
                ' amount. With a cap of 600.7, Total rounds to 601, so "EX49" is 600.7 and 0.3
                ' becomes taxable.
                .Item("EX49").Total = ISPT

                ' These lines add to running totals, so calling this function twice in one
                ' calculation counts concept "45" twice in "EXEN" and "PGR1".
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total

                .Item("45").Exento = ISPT
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

            End With
        Catch ex As Exception
            ' The message includes the worker's Clave so the failing record can be found.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & vTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "46" from the first capture that is not Nothing. Cap1 counts as days paid at
    ''' 40% of the daily salary, Cap2 as days at the full daily salary, and Cap3 as a fixed amount.
    ''' If none is set, the existing Total is kept. The whole amount is taxable and is added to
    ''' "PGR1".
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iDI As Integer, iDF As Integer, iDT As Integer, FI As Date, FF As Date, mCX As CLS_COLLECTION_CONCEPTOS
        Dim vIncapaci As DataTable, vDes As DataTable, TIP_INCAP As String, TOTAL_DIAS_INCPA As Integer
        Dim DIAS_MES As Integer
        Dim vTrabajador As CLS_TRABAJADORc

        Try
            With mCONCEPTOS
                vTrabajador = mTRABAJADOR

                If .Item("46").Cap1 <> Nothing Then
                    ' For example, SueldoDiario 500 with Cap1 of 3 gives 500 × 0.4 × 3 = 600.
                    .Item("46").Total = vTrabajador.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> Nothing Then
                    .Item("46").Total = vTrabajador.SueldoDiario * .Item("46").Cap2
                Else
                    If .Item("46").Cap3 <> Nothing Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                End If
                ' This runs even when no capture changed Total, so any earlier value of "46" is
                ' still added to "PGR1".
                .Item("PGR1").Total += .Item("46").Total
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first capture that is not Nothing (Cap1, then Cap2, then Cap3) into concept "50"
    ''' as an amount. It marks the whole Total as taxable and adds it to "PGR1"; with no capture,
    ''' the previous Total is kept and still added.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iSDO As Double, iDI As Integer, iPRIMAS As Double, mCX As CLS_COLLECTION_CONCEPTOS

        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> Nothing Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> Nothing Then
                    .Item("50").Total = .Item("50").Cap2
                Else
                    If .Item("50").Cap3 <> Nothing Then
                        .Item("50").Total = .Item("50").Cap3
                    End If
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the "50" adjustment, applied to concept "56B": the first non-Nothing capture
    ''' becomes Total, Exento is 0, and the full Total is added to "PGR1".
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                 , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCX As CLS_COLLECTION_CONCEPTOS

        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> Nothing Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> Nothing Then
                    .Item("56B").Total = .Item("56B").Cap2
                Else
                    If .Item("56B").Cap3 <> Nothing Then
                        .Item("56B").Total = .Item("56B").Cap3
                    End If
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "51B", the extra tax attributed to concepts "31" and "31A" when each is flagged
    ''' Reglamento 86. For each one, the annual amount is turned into a monthly share (÷365×30.4)
    ''' and added to a 30-day salary. The tax rise this causes, divided by the monthly share, gives
    ''' a rate that is applied to the full annual amount, and the results of both concepts are
    ''' summed.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vBaseGravable As Double, mCX As CLS_COLLECTION_CONCEPTOS, vBaseGrav As Double = 0
        Dim TablaImpuesto As CLS_TABLAS_IMPUESTOS, TablaImpuestoLI As CLS_TABLAS_IMPUESTOS
        Dim impActual As CLS_IMPUESTOS = New CLS_IMPUESTOS, impAnual As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim impActualCalculos As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim iDiasMes As Integer, iSDM As Double, iBaseA As Double, iBaseM As Double
        Dim iIMP As Double, iDif As Double, iTasa As Double = 0, iBAno As Double

        Try
            With mCONCEPTOS
                iDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly salary always uses 30 days, whatever the actual length of the month.
                iSDM = mTRABAJADOR.SueldoDiario * 30

                'Calculo de venta al publico
                iTasa = 0

                'Calculo del impuesto actual base
                impActual.CalculoReglamento113_(iSDM)

                ' For "31" only the taxable part (Total minus "EX31") is used; the "31A" block
                ' below uses its full Total.
                If .Item("31").Reglamento = 86 Then
                    iBAno = .Item("31").Total - .Item("EX31").Total

                    ' For example, iBAno 3650 gives iBaseA = 3650/365×30.4 = 304. If the tax rises
                    ' by 30.4, the rate is 0.1 and the contribution is 365.
                    iBaseA = iBAno / 365 * 30.4
                    iBaseM = iSDM + iBaseA

                    'Calculo del impuesto anual base
                    impAnual.CalculoReglamento113_(iBaseM)

                    ' impActual holds the tax on salary alone and is computed once for both
                    ' concepts; impAnual is recalculated for each.
                    iDif = impAnual.ISPT - impActual.ISPT

                    ' The guard avoids dividing by a zero monthly share; that concept then adds
                    ' nothing.
                    If iBaseA <> 0 Then
                        iIMP = iDif / iBaseA

                        iTasa += iBAno * iIMP

                    Else
                        'Ignorar cuando la base anual sea cero
                        iTasa += 0
                    End If
                Else
                    iTasa += 0
                End If

                ' Same calculation for "31A". It reuses impAnual, whose result is replaced by the
                ' new CalculoReglamento113_ call.
                If .Item("31A").Reglamento = 86 Then
                    iBAno = .Item("31A").Total

                    iBaseA = iBAno / 365 * 30.4
                    iBaseM = iSDM + iBaseA

                    'Calculo del impuesto anual base
                    impAnual.CalculoReglamento113_(iBaseM)

                    iDif = impAnual.ISPT - impActual.ISPT

                    If iBaseA <> 0 Then
                        iIMP = iDif / iBaseA

                        iTasa += iBAno * iIMP

                    Else
                        'Ignorar cuando la base anual sea cero
                        iTasa += 0
                    End If
                Else
                    iTasa += 0
                End If

                ' Overwrites "51B"; it becomes 0 when neither concept has Reglamento 86.
                .Item("51B").Total = iTasa

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax and subsidy for the current "PGR1" using the table named by the period's
    ''' Tabla_Ispt, and stores them in "IMP1" and "CRED". The net of the two goes to "51" when
    ''' positive and to "51A" otherwise. Manual captures on "51" or "51A" then override the result.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mBaseGrav As Double, mCX As CLS_COLLECTION_CONCEPTOS, BASE_667 As Double, SMDF As Double, TOTAL_DIAS_SUELDO As Integer
        Dim vBd As DataTable, FI As Date, FF As Date, vPer As DataTable, vBim As DataTable, mPER As CLS_PERIODO, mBIM As CLS_PERIODO
        Dim sdo As Double = 0, ue As Double = 0, d6 As Double = 0, d7 As Double = 0, suv As Double = 0
        Dim PCENTUE As Double, TOT_RESTO_GRAV As Double, TOT_RESTO_GRAV_PER As Double = 0
        Dim TOT_EXCEDENTE As Double, PREISR As Double, ISPT As Double
        Dim iCDM As Double, iISPT As Double, iSDM As Double = 0
        Dim vTrabajador As CLS_TRABAJADORc

        Try
            vTrabajador = mTRABAJADOR
            mCX = mCONCEPTOS
            mPER = mPERIODO

            mBaseGrav = mCX("PGR1").Total
            iISPT = 0
            iSDM = 0

            ' With a base of zero or less, both values stay 0 and no table lookup is made.
            If mBaseGrav > 0 Then
                iISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBaseGrav)
                iSDM = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBaseGrav)
            End If

            mCX("IMP1").Total = iISPT
            mCX("CRED").Total = iSDM

            ' A positive net goes to 51 and a negative one to 51A. At exactly zero both are 0.
            iCDM = mCX("IMP1").Total - mCX("CRED").Total

            'Esto es un ajuste empirico los calculos que aparecen en el sace y
            'El calculo real, es que miran el ultimo renglon del archivo de apartamento de impuestos
            'Y si es negativo, es el calculo que despliega en el carga isr mensual
            If iCDM > 0 Then
                mCX("51").Total = iCDM
                mCX("51A").Total = 0
            Else
                mCX("51").Total = 0
                mCX("51A").Total = iCDM
            End If

            ' A capture on "51" clears "51A" and takes Cap1, Cap2 or Cap3 in that order. If none
            ' is set, the computed "51" remains.
            If mCX("51").Capturado = True Then
                mCX("51A").Total = 0
                If mCX("51").Cap1 <> Nothing Then
                    mCX("51").Total = mCX("51").Cap1
                ElseIf mCX("51").Cap2 <> Nothing Then
                    mCX("51").Total = mCX("51").Cap2
                Else
                    If mCX("51").Cap3 <> Nothing Then
                        mCX("51").Total = mCX("51").Cap3
                    End If
                End If
            End If

            ' This check runs after the "51" check. If both are captured, "51A" wins and "51" ends
            ' at 0.
            If mCX("51A").Capturado = True Then
                mCX("51").Total = 0
                If mCX("51A").Cap1 <> Nothing Then
                    mCX("51A").Total = mCX("51A").Cap1
                ElseIf mCX("51A").Cap2 <> Nothing Then
                    mCX("51A").Total = mCX("51A").Cap2
                Else
                    If mCX("51A").Cap3 <> Nothing Then
                        mCX("51A").Total = mCX("51A").Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & vTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax for the period by projecting "PGR1" to a full span. At month end (IsMesFin),
    ''' the base is the month's accumulated "PGR1" plus the current one, and "IMP1" and "CRED" are
    ''' the month's amounts minus what was already accumulated. Otherwise, the period's income is
    ''' scaled up to mDiasProyecta days, taxed, and scaled back to the days worked. The net then
    ''' goes to "51" or "51A" as in the table variant.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mBaseGrav As Double, mCX As CLS_COLLECTION_CONCEPTOS, BASE_667 As Double, SMDF As Double, TOTAL_DIAS_SUELDO As Integer
        Dim vBd As DataTable, prox As Double, proxIsr As Double, difer As Double
        Dim sdo As Double = 0, ue As Double = 0, d6 As Double = 0, d7 As Double = 0, suv As Double = 0, suvPle As Double = 0
        Dim PCENTUE As Double, TOT_RESTO_GRAV As Double, TOT_RESTO_GRAV_PER As Double = 0
        Dim TOT_EXCEDENTE As Double, PREISR As Double, ISPT As Double, isr As Double
        Dim iCDM As Double, iISPT As Double, iSDM As Double = 0
        Dim isrProxTabla As Double, subsProxTabla As Double, credProxTabla As Double, mDiasProyecta As Double
        Dim vTrabajador As CLS_TRABAJADORc
        Dim iPERIODO As CLS_PERIODO, mANTERIORES As CLS_COLLECTION_CONCEPTOS
        Dim taActual As CLS_TABLAS_IMPUESTOS, taLI As CLS_TABLAS_IMPUESTOS
        Dim taProximo As CLS_TABLAS_IMPUESTOS, taIprox As CLS_TABLAS_IMPUESTOS
        Dim impLI As Double, imp113 As Double, tasa113 As Double
        Dim impProx As Double, tasaProx As Double
        Dim ttot As Double, tact As Double, ttotA As Double, tantA As Double, DiasTotal As Double
        Dim pgr1Actual As Double, pgr1Prox As Double, DETOX As Double, impTMP As Double

        Try
            vTrabajador = mTRABAJADOR
            mCX = mCONCEPTOS
            iPERIODO = mPERIODO
            mANTERIORES = mANUALES

            ' The projection span comes from the global parameters, and every non-month-end
            ' scaling below divides by it.
            mDiasProyecta = gPARAMS02.DiasProyecta

            ' Days in this period: "DVIG", "DPEND", "DVAC", "DIASC" and "SEPD", minus absences in
            ' "DAUS".
            tact = (mCX("DVIG").Total + mCX("DPEND").Total) + mCX("DVAC").Total + mCX("DIASC").Total + mCX("SEPD").Total
            tact = tact - mCX("DAUS").Total

            ' The prior days count only "DVIG", "DPEND" and "DVAC"; DiasTotal is used only to
            ' rescale a negative "51A" at month end.
            tantA = (mANTERIORES("DVIG").AcumuladoMensual + mANTERIORES("DPEND").AcumuladoMensual) + mANTERIORES("DVAC").AcumuladoMensual

            DiasTotal = tact + tantA

            ' The whole tax calculation depends on a positive current "PGR1"; otherwise "IMP1",
            ' "SUBS" and "CRED" are all set to 0.
            If mCX("PGR1").Total > 0 Then
                If iPERIODO.IsMesFin = True Then
                    ' IIf evaluates both branches, but dividing Doubles by a tact of 0 yields
                    ' Infinity or NaN rather than an exception, and the 0 branch is chosen anyway.
                    pgr1Actual = IIf(tact > 0, (mANTERIORES("PGR1").AcumuladoMensual) + mCX("PGR1").Total, 0)
                Else
                    ' For example, PGR1_anterior 0, current "PGR1" 1500, tact 15 and mDiasProyecta
                    ' 30 give a projected base of 1500/15×30 = 3000.
                    pgr1Actual = IIf(tact > 0, ((vTrabajador.PGR1_anterior + mCX("PGR1").Total) / tact) * mDiasProyecta, 0)
                End If

                ' Any capture that is not Nothing replaces both the period's "PGR1" and the
                ' projected base, with no scaling, even when Capturado is false.
                If mCX("PGR1").Cap1 <> Nothing Then
                    mCX("PGR1").Total = mCX("PGR1").Cap1
                    pgr1Actual = mCX("PGR1").Total
                ElseIf mCX("PGR1").Cap2 <> Nothing Then
                    mCX("PGR1").Total = mCX("PGR1").Cap2
                    pgr1Actual = mCX("PGR1").Total
                ElseIf mCX("PGR1").Cap3 <> Nothing Then
                    mCX("PGR1").Total = mCX("PGR1").Cap3
                    pgr1Actual = mCX("PGR1").Total
                End If

                'CALCULO DEL IMPUESTO PARA EL PERIODO ACTUAL
                taActual = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pgr1Actual)
                taLI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pgr1Actual)
                ' Only CuotaFija of the 115 table is used, and it becomes "CRED" below.
                taProximo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pgr1Actual)

                impLI = taActual.LimiteInferior
                imp113 = taActual.CuotaFija
                tasa113 = taActual.Excedente / 100
                ' The tax is (base − LimiteInferior) × Excedente% + CuotaFija. For example, base
                ' 3000, LimiteInferior 2000, Excedente 10 and CuotaFija 100 give 1000×0.1+100 =
                ' 200.
                impTMP = ((pgr1Actual - impLI) * tasa113) + imp113

                If iPERIODO.IsMesFin = True Then
                    impTMP = impTMP - mANTERIORES("IMP1").AcumuladoMensual
                Else
                    ' The tax scales back to the days worked. Continuing the example, 200/30×15 =
                    ' 100.
                    impTMP = (impTMP / mDiasProyecta) * tact
                End If

                mCX("IMP1").Total = impTMP

                ' The "IMP1" override applies only when Capturado is set, and Cap1 is tried first.
                If mCX("IMP1").Capturado = True Then
                    If mCX("IMP1").Cap1 <> Nothing Then
                        mCX("IMP1").Total = mCX("IMP1").Cap1
                    ElseIf mCX("IMP1").Cap2 <> Nothing Then
                        mCX("IMP1").Total = mCX("IMP1").Cap2
                    ElseIf mCX("IMP1").Cap3 <> Nothing Then
                        mCX("IMP1").Total = mCX("IMP1").Cap3
                    End If
                End If

                'VENTA AL PUBLICO
                mCX("SUBS").Total = 0
                ' "CRED" is derived the same way as "IMP1": it is reduced by the accumulated
                ' amount at month end, and otherwise prorated to tact days.
                tasaProx = taProximo.CuotaFija

                If iPERIODO.IsMesFin = True Then
                    tasaProx = tasaProx - mANTERIORES("CRED").AcumuladoMensual
                Else
                    tasaProx = (tasaProx / mDiasProyecta) * tact
                End If

                mCX("CRED").Total = tasaProx

                ' Unlike "IMP1", this override does not check Capturado; any "CRED" capture that
                ' is not Nothing wins.
                If mCX("CRED").Cap1 <> Nothing Then
                    mCX("CRED").Total = mCX("CRED").Cap1
                ElseIf mCX("CRED").Cap2 <> Nothing Then
                    mCX("CRED").Total = mCX("CRED").Cap2
                ElseIf mCX("CRED").Cap3 <> Nothing Then
                    mCX("CRED").Total = mCX("CRED").Cap3
                End If

            Else
                mCX("IMP1").Total = 0
                mCX("SUBS").Total = 0
                mCX("CRED").Total = 0
            End If

            ' A positive net goes to 51 and a negative one to 51A. At exactly zero both are 0.
            DETOX = (mCX("IMP1").Total - (mCX("SUBS").Total + mCX("CRED").Total))

            'Esto es un ajuste empirico los calculos que aparecen en el sace y
            'El calculo real, es que miran el ultimo renglon del archivo de apartamento de impuestos
            'Y si es negativo, es el calculo que despliega en el carga isr mensual
            If DETOX > 0 Then
                mCX("51").Total = DETOX
                mCX("51A").Total = 0
            Else
                mCX("51").Total = 0
                mCX("51A").Total = DETOX
            End If

            ' At month end a negative "51A" is rescaled by DiasTotal/mDiasProyecta. For example,
            ' −60 with 45 total days and a span of 30 becomes −90.
            If iPERIODO.IsMesFin = True And mCX("51A").Total < 0 Then mCX("51A").Total = (mCX("51A").Total / mDiasProyecta) * DiasTotal

            ' Captures follow the same order as in the table variant: a "51" capture clears "51A",
            ' and a later "51A" capture clears "51" and wins.
            If mCX("51").Capturado = True Then
                mCX("51A").Total = 0
                If mCX("51").Cap1 <> Nothing Then
                    mCX("51").Total = mCX("51").Cap1
                ElseIf mCX("51").Cap2 <> Nothing Then
                    mCX("51").Total = mCX("51").Cap2
                ElseIf mCX("51").Cap3 <> Nothing Then
                    mCX("51").Total = mCX("51").Cap3
                End If
            End If

            If mCX("51A").Capturado = True Then
                mCX("51").Total = 0
                If mCX("51A").Cap1 <> Nothing Then
                    mCX("51A").Total = mCX("51A").Cap1
                ElseIf mCX("51A").Cap2 <> Nothing Then
                    mCX("51A").Total = mCX("51A").Cap2
                ElseIf mCX("51A").Cap3 <> Nothing Then
                    mCX("51A").Total = mCX("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & vTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the month's tax by assuming each remaining pay sequence earns the current "PGR1".
    ''' The projected total is taxed with the 113 table and reduced by the month's accumulated
    ''' "IMP1"; the 115 table's CuotaFija, minus accumulated "CRED", gives "CRED". Both are then
    ''' split evenly over the remaining sequences, and the net goes to "51" or "51A".
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mBaseGrav As Double, mCX As CLS_COLLECTION_CONCEPTOS, BASE_667 As Double, mDiasProyectar As Integer
        Dim mAportados As CLS_COLLECTION_CONCEPTOS, SMDF As Double, TOTAL_DIAS_SUELDO As Integer, iDiasProyectar As Integer
        Dim vBd As DataTable, prox As Double, proxIsr As Double, difer As Double, SaldoDistribuir As Double
        Dim sdo As Double = 0, ue As Double = 0, d6 As Double = 0, d7 As Double = 0, suv As Double = 0, suvPle As Double = 0
        Dim PCENTUE As Double, TOT_RESTO_GRAV As Double, TOT_RESTO_GRAV_PER As Double = 0, TOT_EXCEDENTE As Double, PREISR As Double, ISPT As Double, isr As Double
        Dim isrProxTabla As Double, subsProxTabla As Double, credProxTabla As Double
        Dim vTrabajador As CLS_TRABAJADORc
        Dim iPERIODO As CLS_PERIODO, mANTERIORES As CLS_COLLECTION_CONCEPTOS
        Dim taActual As CLS_TABLAS_IMPUESTOS, taLI As CLS_TABLAS_IMPUESTOS
        Dim taProximo As CLS_TABLAS_IMPUESTOS, taIprox As CLS_TABLAS_IMPUESTOS
        Dim impLI As Double, imp113 As Double, tasa113 As Double
        Dim impProx As Double, tasaProx As Double, SecuenciasMes As Integer
        Dim EsMenosUno As Boolean, pgr1Total As Double
        Dim ARCHIVO As String
        Dim FI As Date, FF As Date, vIncapaci As DataTable, oDataRow() As DataRow
        Dim DIAS_APAG As Integer, TIP_INCAP As String, PERIODO As Integer
        Dim iExiste As Boolean, IsMesNomina As CLS_PERIODO, mBimLibres As CLS_COLLECTION_CONCEPTOS
        Dim mBimLibresA As CLS_COLLECTION_CONCEPTOS, mBimLibresM As CLS_COLLECTION_CONCEPTOS
        Dim vBIM As DataTable, IsBimestreNomina As CLS_PERIODO, vBimLibres As DataTable
        Dim COLUMNA As String, mBimLibresPerAct As CLS_COLLECTION_CONCEPTOS
        Dim vBimLibresPerAct As DataTable, BASE_PERACT As Double, BASE_PERANT As Double
        Dim IMPUESTO_PERIODO_ACTUAL As Double, IMPUESTO_PERIODO_ANTERIOR As Double, DETOX As Double
        Dim TOT_ISR_BASE As Double, tot_dias As Integer, IMP_FAPT As Double, DPVAC As Double
        Dim mPER As CLS_PERIODO
        Dim TOT_ISR_PROYECTADO As Double, ISR_MES_BIM As Double, ISR_IMP_A_AJUSTAR As Double

        Try
            vTrabajador = mTRABAJADOR
            mCX = mCONCEPTOS
            iPERIODO = mPERIODO
            mANTERIORES = mANUALES

            ' Remaining sequences include the current one. For example, SecuenciasMes 4 at
            ' SecuenciaActual 2 gives 3; values of zero or less are clamped to 1 so the divisions
            ' below stay valid.
            SecuenciasMes = iPERIODO.SecuenciasMes - iPERIODO.SecuenciaActual + 1
            If SecuenciasMes <= 0 Then
                SecuenciasMes = 1
            End If

            ' A captured "PGR1" uses Cap1 alone as the whole-month base, with no projection or
            ' accumulation added.
            If mCX("PGR1").Capturado = True Then
                mCX("PGR1").Total = mCX("PGR1").Cap1
                pgr1Total = mCX("PGR1").Total
            Else
                ' For example, a current "PGR1" of 1000, 3 remaining sequences and 1000
                ' accumulated give 3×1000+1000 = 4000.
                pgr1Total = (mCX("PGR1").Total * SecuenciasMes) + mANTERIORES("PGR1").AcumuladoMensual
            End If

            ' The check uses the period's own "PGR1" Total, which for a capture is Cap1, not the
            ' projected base.
            If mCX("PGR1").Total > 0 Then
                'DEBEMOS PRIMERO DE ENCONTRAR CUAL ES EL IMPUESTO QUE CORRESPONDE AL MES

                'Periodo actual - 113
                taActual = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pgr1Total)
                taLI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pgr1Total)
                taProximo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pgr1Total)

                If mCX("IMP1").Capturado = True Then
                    mCX("IMP1").Total = mCX("IMP1").Cap1
                Else
                    '"IMP1
                    impLI = taActual.LimiteInferior
                    imp113 = taActual.CuotaFija
                    tasa113 = taActual.Excedente / 100
                    impProx = ((pgr1Total - impLI) * tasa113) + imp113
                    ' The month's tax minus what was already withheld this month is the amount
                    ' left to spread.
                    mCX("IMP1").Total = impProx - mANTERIORES("IMP1").AcumuladoMensual
                End If

                'VENTA AL PUBLICO +++++ RENGLON 92 "tasa"
                If mCX("CRED").Capturado = True Then
                    mCX("CRED").Total = mCX("CRED").Cap1
                Else
                    tasaProx = taProximo.CuotaFija
                    ' "CRED" follows the same pattern: the table's CuotaFija minus the month's
                    ' accumulated "CRED".
                    mCX("CRED").Total = tasaProx - mANTERIORES("CRED").AcumuladoMensual
                End If

                ' The division also applies to captured values. For example, 300 left over 3
                ' remaining sequences gives 100 for this period.
                mCX("IMP1").Total = mCX("IMP1").Total / SecuenciasMes
                mCX("CRED").Total = mCX("CRED").Total / SecuenciasMes
            Else
                mCX("IMP1").Total = 0
                mCX("CRED").Total = 0
                mCX("SUBS").Total = 0
            End If

            'RENGLON 49 DETERMINACION DEL ISR
            DETOX = mCX("IMP1").Total - mCX("CRED").Total

            If DETOX > 0 Then
                mCX("51").Total = DETOX
                mCX("51A").Total = 0

            Else
                mCX("51").Total = 0
                mCX("51A").Total = DETOX
            End If

            ' A "51" capture sets "51A" to 0 after taking its value; the "51A" check runs later,
            ' so a capture there takes precedence.
            If mCX("51").Capturado = True Then
                If mCX("51").Cap1 <> Nothing Then
                    mCX("51").Total = mCX("51").Cap1
                ElseIf mCX("51").Cap2 <> Nothing Then
                    mCX("51").Total = mCX("51").Cap2
                ElseIf mCX("51").Cap3 <> Nothing Then
                    mCX("51").Total = mCX("51").Cap3
                End If
                mCX("51A").Total = 0
            End If

            If mCX("51A").Capturado = True Then
                If mCX("51A").Cap1 <> Nothing Then
                    mCX("51A").Total = mCX("51A").Cap1
                ElseIf mCX("51A").Cap2 <> Nothing Then
                    mCX("51A").Total = mCX("51A").Cap2
                ElseIf mCX("51A").Cap3 <> Nothing Then
                    mCX("51A").Total = mCX("51A").Cap3
                End If
                mCX("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & vTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's tax from day counts. DiasSem is 7 for "SEMANAL" and 15 for any other
    ''' category. Future periods in the month are assumed to earn the daily salary, and this
    ''' period's share of the tax and of "CRED" is prorated by its days. At month end nothing is
    ''' projected, and the results are the month's totals minus what has already accumulated.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mBaseGrav As Double, mCX As CLS_COLLECTION_CONCEPTOS, BASE_667 As Double, SMDF As Double, TOTAL_DIAS_SUELDO As Integer
        Dim vBd As DataTable, prox As Double, proxIsr As Double, difer As Double, SaldoDistribuir As Double
        Dim sdo As Double = 0, ue As Double = 0, d6 As Double = 0, d7 As Double = 0, suv As Double = 0, suvPle As Double = 0
        Dim PCENTUE As Double, TOT_RESTO_GRAV As Double, TOT_RESTO_GRAV_PER As Double = 0
        Dim TOT_EXCEDENTE As Double, PREISR As Double, ISPT As Double, isr As Double
        Dim isrProxTabla As Double, subsProxTabla As Double, credProxTabla As Double
        Dim vTrabajador As CLS_TRABAJADORc
        Dim iPERIODO As CLS_PERIODO, mANTERIORES As CLS_COLLECTION_CONCEPTOS
        Dim taActual As CLS_TABLAS_IMPUESTOS, taLI As CLS_TABLAS_IMPUESTOS
        Dim taProximo As CLS_TABLAS_IMPUESTOS, taIprox As CLS_TABLAS_IMPUESTOS
        Dim impLI As Double, imp113 As Double, tasa113 As Double, puentreAnio As Integer
        Dim impProx As Double, tasaProx As Double, SecuenciasMes As Double
        Dim EsMenosUno As Boolean, pgr1Total As Double, DiasSem As Integer, FaUs As Double
        Dim ISR_BASE As Double, DiasTotal As Double, DiasTotalAnt As Double, DiasTotalAnio As Integer
        Dim iSAbs As Double, iTAbs As Double, insAb As Double, iDFin As Integer, DeTox As Double
        Dim iDPGR1 As Double

        Try
            vTrabajador = mTRABAJADOR
            mCX = mCONCEPTOS
            iPERIODO = mPERIODO
            mANTERIORES = mANUALES

            SecuenciasMes = iPERIODO.SecuenciasMes - iPERIODO.SecuenciaActual + 1
            If SecuenciasMes <= 0 Then
                SecuenciasMes = 1
            End If

            'COMENTARIO SON LAS TABLAS CORRECTAS
            '113 - MENSUALES 316, 114 - SEMANALES, 115 ANUALES 213

            '(113) (II) Si es MENSUAL   = SecuenciasMes * 30
            '(114) (II)              = SecuenciasMes * 07
            DiasSem = IIf(iPERIODO.Categoria = "SEMANAL", 7, 15)

            ' Days still to come after this period: remaining sequences minus one, times DiasSem,
            ' and 0 at month end. For example, for "SEMANAL" with 3 remaining this is 21−7 = 14.
            DiasTotalAnt = IIf(iPERIODO.IsMesFin = True, 0, SecuenciasMes * DiasSem)
            If DiasTotalAnt > 0 Then
                DiasTotalAnt = DiasTotalAnt - DiasSem
            End If
            ' Days from this period to the month's end, such as 21 in the same example; the
            ' proration below divides by it.
            DiasTotal = IIf(iPERIODO.IsMesFin = True, 0, SecuenciasMes * DiasSem) 'Para los cierres no debe haber "dias"

            ' Days in the whole month: SecuenciasMes × DiasSem, such as 4×7 = 28. This is used
            ' only for the month-end rescaling of "51A".
            DiasTotalAnio = iPERIODO.SecuenciasMes * DiasSem

            FaUs = mCX("DVIG").Total + mCX("SEPD").Total + mCX("DVAC").Total
            ' iDFin is an Integer, so Option Strict Off lets the Double sum be rounded on
            ' assignment. It already includes this period's days (FaUs).
            iDFin = FaUs + mANTERIORES("DVIG").AcumuladoMensual + mANTERIORES("SEPD").AcumuladoMensual + mANTERIORES("DVAC").AcumuladoMensual

            '"PGR1

            If mCX("PGR1").Capturado = True Then
                mCX("PGR1").Total = mCX("PGR1").Cap1
                pgr1Total = mCX("PGR1").Total
            Else
                ' The projected base includes future periods at SueldoDiario × DiasTotalAnt. For
                ' example, 100 × 14 adds 1400.
                pgr1Total = mCX("PGR1").Total + mANTERIORES("PGR1").AcumuladoMensual + (vTrabajador.SueldoDiario * DiasTotalAnt)
            End If

            If mCX("PGR1").Total > 0 Then
                'DEBEMOS PRIMERO DE ENCONTRAR CUAL ES EL IMPUESTO QUE CORRESPONDE AL MES

                'Periodo actual - 113
                taActual = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pgr1Total)

                'VENTA AL PUBLICO
                taLI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pgr1Total)

                'Periodo actual - Proximo
                taProximo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pgr1Total)

                If mCX("IMP1").Capturado = True Then
                    mCX("IMP1").Total = mCX("IMP1").Cap1
                Else
                    '"IMP1
                    impLI = taActual.LimiteInferior
                    imp113 = taActual.CuotaFija
                    insAb = taActual.Excedente / 100
                    ' The tax is (base − LimiteInferior) × Excedente% + CuotaFija, as in the other
                    ' projection variants.
                    impProx = ((pgr1Total - impLI) * insAb) + imp113

                    ' "IMP1" is set only for "SEMANAL" and "QUINCENAL"; for any other category,
                    ' the previous "IMP1" is kept.
                    If iPERIODO.Categoria = "SEMANAL" Then
                        If iPERIODO.IsMesFin = True Then
                            ' iDFin + FaUs is zero, for example, when no days are recorded this
                            ' month; the tax is then 0.
                            If iDFin + FaUs = 0 Then
                                mCX("IMP1").Total = 0
                            Else
                                mCX("IMP1").Total = impProx - mANTERIORES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If iDFin + FaUs = 0 Then
                                mCX("IMP1").Total = 0
                            Else
                                ' For "SEMANAL", the accumulated "IMP1" is subtracted before
                                ' prorating. For example, (400−100)/21×7 = 100.
                                mCX("IMP1").Total = ((impProx - mANTERIORES("IMP1").AcumuladoMensual) / DiasTotal) * FaUs
                            End If
                        End If
                    End If
                    If iPERIODO.Categoria = "QUINCENAL" Then
                        If iPERIODO.IsMesFin = True Then
                            If iDFin + FaUs = 0 Then
                                mCX("IMP1").Total = 0
                            Else
                                mCX("IMP1").Total = impProx - mANTERIORES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If iDFin + FaUs = 0 Then
                                mCX("IMP1").Total = 0
                            Else
                                ' For "QUINCENAL", the full monthly tax is prorated with no
                                ' accumulated subtraction. For example, 400/30×15 = 200 when
                                ' DiasTotal is 30.
                                mCX("IMP1").Total = (impProx / DiasTotal) * FaUs
                            End If
                        End If
                    End If

                End If

                'VENTA AL PUBLICO
                '+++++ RENGLON 92 "tasa"
                If mCX("CRED").Capturado = True Then
                    mCX("CRED").Total = mCX("CRED").Cap1
                Else
                    tasaProx = taProximo.CuotaFija

                    ' When the 115 table's CuotaFija is zero or less, "CRED" reverses any positive
                    ' accumulated "CRED". For example, an accumulated 50 becomes −50.
                    If tasaProx > 0 Then
                        If iPERIODO.Categoria = "SEMANAL" Then
                            If iPERIODO.IsMesFin = True Then
                                If iDFin + FaUs = 0 Then
                                    mCX("CRED").Total = 0
                                Else
                                    mCX("CRED").Total = (tasaProx - mANTERIORES("CRED").AcumuladoMensual)
                                End If
                            Else
                                If iDFin + FaUs = 0 Then
                                    mCX("CRED").Total = 0
                                Else
                                    mCX("CRED").Total = ((tasaProx - mANTERIORES("CRED").AcumuladoMensual) / DiasTotal) * FaUs
                                End If
                            End If
                        End If
                        If iPERIODO.Categoria = "QUINCENAL" Then
                            If iPERIODO.IsMesFin = True Then
                                If iDFin + FaUs = 0 Then
                                    mCX("CRED").Total = 0
                                Else
                                    mCX("CRED").Total = (tasaProx - mANTERIORES("CRED").AcumuladoMensual)
                                End If
                            Else
                                If iDFin + FaUs = 0 Then
                                    mCX("CRED").Total = 0
                                Else
                                    ' "QUINCENAL" prorates the full CuotaFija without subtracting
                                    ' accumulated "CRED", matching the "IMP1" branch above.
                                    mCX("CRED").Total = (tasaProx / DiasTotal) * FaUs
                                End If
                            End If
                        End If
                    Else
                        mCX("CRED").Total = 0
                        If mANTERIORES("CRED").AcumuladoMensual > 0 Then
                            mCX("CRED").Total = (mANTERIORES("CRED").AcumuladoMensual) * -1
                        End If
                    End If

                End If

            Else
                mCX("IMP1").Total = 0
                mCX("CRED").Total = 0
            End If

            iDPGR1 = mCX("IMP1").Total - mCX("CRED").Total

            If iDPGR1 > 0 Then
                mCX("51").Total = iDPGR1
                mCX("51A").Total = 0
            Else
                mCX("51").Total = 0
                mCX("51A").Total = iDPGR1
            End If

            ' Before month end, a nonzero "51A" clears both results and sets "CRED" equal to
            ' "IMP1", so the period's net is 0.
            If iPERIODO.IsMesFin = False And mCX("51A").Total <> 0 Then
                mCX("51").Total = 0
                mCX("51A").Total = 0
                mCX("CRED").Total = mCX("IMP1").Total
            End If

            ' At month end a negative "51A" scales by the month's days so far over DiasTotalAnio.
            ' For example, −120 with 21 of 28 days becomes −90.
            If iPERIODO.IsMesFin = True And mCX("51A").Total < 0 Then mCX("51A").Total = (mCX("51A").Total / DiasTotalAnio) * (mANTERIORES("DVIG").AcumuladoMensual + mANTERIORES("SEPD").AcumuladoMensual + FaUs)

            ' A "51" capture sets "51A" to 0; the "51A" check below runs later, so when both are
            ' captured "51A" wins.
            If mCX("51").Capturado = True Then
                If mCX("51").Cap1 <> Nothing Then
                    mCX("51").Total = mCX("51").Cap1
                ElseIf mCX("51").Cap2 <> Nothing Then
                    mCX("51").Total = mCX("51").Cap2
                ElseIf mCX("51").Cap3 <> Nothing Then
                    mCX("51").Total = mCX("51").Cap3
                End If
                mCX("51A").Total = 0
            End If
            If mCX("51A").Capturado = True Then
                If mCX("51A").Cap1 <> Nothing Then
                    mCX("51A").Total = mCX("51A").Cap1
                ElseIf mCX("51A").Cap2 <> Nothing Then
                    mCX("51A").Total = mCX("51A").Cap2
                ElseIf mCX("51A").Cap3 <> Nothing Then
                    mCX("51A").Total = mCX("51A").Cap3
                End If
                mCX("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & vTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
