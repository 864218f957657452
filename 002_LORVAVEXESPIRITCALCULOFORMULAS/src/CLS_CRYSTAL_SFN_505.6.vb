' Calculates individual payroll concepts for one worker and one period, as functions of a partial
' class that implements I_FORMULARIO. Each function reads captured values (Cap1 to Cap3), day
' counters such as DVIG or DAUS, and, where it takes mANUALES, the month-to-date accumulations. It
' writes Total, Exento and Gravado back into the shared concept collection, and no function
' returns a value. p_45_ValesDespensa adds to PSGR, and p_50 and p_56B add to PGR1; d_51_ISPT_
' reads PGR1 plus PSGR as its tax base, so those amounts enter the base only if their routines run
' before it. Each function catches its own exceptions and shows them in a message box, so a
' failure can leave the collection partly updated while the calculation goes on.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports MinetraCore
Imports MinetraLogic

Partial Public Class CLS_CRYSTAL_SFN_505

    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 45 and its exempt part. When 45 is captured, Cap1 is used as is. Otherwise the
    ''' amount is chosen by CategoriaFactor, ClaveCompania and TipoFactor, then capped by
    ''' dblRangoPercEX. In both paths the exempt part is the lesser of the amount and the monthly
    ''' exempt limit. Concepts 45, 49 and EX49 are written, and PSGR is increased, only when the
    ''' amount is positive; otherwise their previous values stay.
    ''' </summary>
    Function p_45_ValesDespensa( _
                                  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                  ) As Object 'Implements I_FORMULARIO.p_45_ValesDespensa
        Try

        Dim Periodo = mPERIODO
        Dim Trabajador = mTRABAJADOR
        Dim Conceptos = mCONCEPTOS
        Dim Anteriores = mANUALES
        Dim dblRangoPercEX As Double
        Dim dblAplicaUMA As Double
        Dim dblDiasPeriodo As Double
        Dim dblValeDespensa As Double
        Dim dblTotalPERC As Double
        Dim dblTotalPERCAnteriores As Double
        Dim dblMontoValesExento As Double
        Dim Factorcomp As Double
        Dim dblExentoUMA_Diario As Double
        Dim dblExentoUMA_Mensual As Double

        ' Period days are DVIG+DVAC+SEPD+DPEND−(DAUS−DIASO). For example, 15 vigent days with DAUS
        ' 2 and DIASO 1 gives 15−(2−1)=14.
        dblDiasPeriodo = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total
        dblDiasPeriodo -= (Conceptos("DAUS").Total - Conceptos("DIASO").Total)


        'Si ingresa ahora y es MENOS TRABAJADORES, sino toma del mes
        If Trabajador.FechaIngreso >= mPERIODO.FechaInicial And _
            Trabajador.FechaIngreso <= mPERIODO.FechaFinal Then

            ' A hire date inside the period replaces the concept-based count with inclusive
            ' calendar days. For example, hired on the 10th with the period ending on the 15th
            ' gives 5+1=6 days.
            dblDiasPeriodo = DateDiff(DateInterval.Day, Trabajador.FechaIngreso, mPERIODO.FechaFinal) + 1
        End If


        ' Days already paid earlier this month, using the same formula over AcumuladoMensual. The
        ' compound -= subtracts the whole DAUS−DIASO difference, exactly as in the line above.
        dblTotalPERCAnteriores = Anteriores("DVIG").AcumuladoMensual + Anteriores("DVAC").AcumuladoMensual + Anteriores("SEPD").AcumuladoMensual + Anteriores("DPEND").AcumuladoMensual
        dblTotalPERCAnteriores -= Anteriores("DAUS").AcumuladoMensual - Anteriores("DIASO").AcumuladoMensual

        ' Month-to-date days. Only the month-end rules for companies 006, 002 and 003 use this
        ' value.
        dblTotalPERC = dblDiasPeriodo + dblTotalPERCAnteriores

        Dim intdias As Integer
        ' Calendar days of the month in which the period starts, for example 31 for a period
        ' starting in a 31-day month. The fixed monthly amounts below are prorated over this
        ' count.
        intdias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

        'UMA o s.m.
        dblAplicaUMA = IIf(Conceptos("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) 'Valor del UMA o SM VIGENTE

        'UMA o s.m. Exento 
        dblExentoUMA_Diario = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

        ' Upper cap for calculated vouchers only: the daily rate times (15 + DPEND). For example,
        ' a rate of 100 with DPEND 0 gives 1500.
        dblRangoPercEX = dblAplicaUMA * (15 + Conceptos("DPEND").Total)

        ' Monthly exempt limit is the daily exempt rate times 30, less EX49 already accumulated
        ' this month. For example, 100×30=3000 less 1200 leaves 1800.
        dblExentoUMA_Mensual = dblExentoUMA_Diario * 30

        'Resta la Ayuda de despensa 
        dblExentoUMA_Mensual -= Anteriores("EX49").AcumuladoMensual
        ' Floors the limit at zero, so an accumulated EX49 above the limit gives a zero exempt
        ' part rather than a negative one.
        dblExentoUMA_Mensual = IIf(dblExentoUMA_Mensual <= 0, 0, dblExentoUMA_Mensual)


        dblValeDespensa = 0
        ' A captured amount bypasses both the company rules and the dblRangoPercEX cap.
        If Conceptos("45").Capturado Then
            If Conceptos("45").Cap1 <> 0 Then
                dblValeDespensa = Conceptos("45").Cap1
            Else
                dblValeDespensa = 0
            End If

            If dblValeDespensa > dblExentoUMA_Mensual Then
                dblMontoValesExento = dblExentoUMA_Mensual
            Else
                dblMontoValesExento = dblValeDespensa
            End If
        Else
            ' Category S starts from a salary-factor formula for companies outside the listed set.
            ' The separate Ifs that follow then override it per company and TipoFactor; when
            ' several match, the later one wins. A company that matches none, such as 009 with
            ' another TipoFactor, or 006, 002 or 003 outside month end, keeps 0.
            If Trabajador.CategoriaFactor.Trim = "S" Then
                If Trabajador.ClaveCompania.Trim <> "009" And _
                     Trabajador.ClaveCompania.Trim <> "012" And _
                     Trabajador.ClaveCompania.Trim <> "002" And _
                     Trabajador.ClaveCompania.Trim <> "003" And _
                     Trabajador.ClaveCompania.Trim <> "006" Then
                    Factorcomp = gPARAMS02.ValesDespensaSp
                    ' For example, SueldoDiario 200, 14 days and a factor of 0.1 give 280.
                    dblValeDespensa = Trabajador.SueldoDiario * dblDiasPeriodo * Factorcomp
                End If

                If Trabajador.ClaveCompania.Trim = "009" And _
                     Trabajador.TipoFactor.Trim = "SPB" Then
                    ' Fixed monthly amount prorated by calendar days. For example, 135/30×15 gives
                    ' 67.5.
                    dblValeDespensa = (135 / intdias) * dblDiasPeriodo
                End If
                If Trabajador.ClaveCompania.Trim = "009" And _
                         Trabajador.TipoFactor.Trim = "SNB" Then
                    dblValeDespensa = (350 / intdias) * dblDiasPeriodo
                End If

                If Trabajador.ClaveCompania.Trim = "012" Then
                    ' Unlike the other rules, company 012 divides by the period's own Dias and
                    ' adds DIASO back to the days. For example, ValesDespensaSc 500, Dias 15 and
                    ' 14+1 days give 500.
                    dblValeDespensa = gPARAMS02.ValesDespensaSc / Periodo.Dias * (dblDiasPeriodo + Conceptos("DIASO").Total)
                End If

                If Trabajador.ClaveCompania.Trim = "006" And _
                    Periodo.IsMesFin Then
                    ' Pays at month end what remains of 250 after concept 45 already paid this
                    ' month, prorated by month-to-date days. If 45 already exceeds 250 the result
                    ' is negative, and the check before registering skips it.
                    Dim ValeProporcion = 250 - Anteriores("45").AcumuladoMensual
                    dblValeDespensa = (ValeProporcion / intdias) * dblTotalPERC
                End If

                ' SPA qualifies from 21 month-to-date days, while SNA below needs more than 21.
                ' Below the threshold the amount stays 0.
                If Trabajador.ClaveCompania.Trim = "002" And _
                    Periodo.IsMesFin And _
                    Trabajador.TipoFactor.Trim = "SPA" And _
                    dblTotalPERC >= 21 Then
                    dblValeDespensa = 440
                End If

                If Trabajador.ClaveCompania.Trim = "002" And _
                 Periodo.IsMesFin And _
                 Trabajador.TipoFactor.Trim = "SNA" And _
                 dblTotalPERC > 21 Then
                    dblValeDespensa = 470
                End If

                If Trabajador.ClaveCompania.Trim = "003" And _
                   Periodo.IsMesFin Then
                    ' For example, 530 over a 30-day month with 15 month-to-date days gives 265.
                    dblValeDespensa = (530 / intdias) * dblTotalPERC
                End If

            Else
                ' Every other category: all companies except 009 use ValesDespensaCp over the days
                ' plus DIASO, while 009 uses a fixed 0.08 of salary over the days without DIASO.
                If Trabajador.ClaveCompania.Trim <> "009" Then
                    Factorcomp = gPARAMS02.ValesDespensaCp
                    dblValeDespensa = Trabajador.SueldoDiario * (dblDiasPeriodo + Conceptos("DIASO").Total) * Factorcomp
                Else

                    If Trabajador.ClaveCompania.Trim = "009" Then
                        dblValeDespensa = Trabajador.SueldoDiario * 0.08 * dblDiasPeriodo
                    End If

                End If
            End If


            ' Caps only the calculated amount; the captured path never reaches this point.
            If dblValeDespensa > dblRangoPercEX Then
                dblValeDespensa = dblRangoPercEX
            End If

            ' For example, an amount of 2000 against a limit of 1800 gives an exempt part of 1800,
            ' leaving 200 taxable.
            If dblValeDespensa > dblExentoUMA_Mensual Then
                dblMontoValesExento = dblExentoUMA_Mensual
            Else
                dblMontoValesExento = dblValeDespensa
            End If

        End If


        ' A zero or negative amount writes nothing, so concepts 45, 49, EX49 and PSGR keep their
        ' prior values.
        If dblValeDespensa > 0 Then

            'Registra el Concepto 45
            Conceptos("45").Total = dblValeDespensa
            Conceptos("45").Exento = dblMontoValesExento


            'Para que aparezca en formulario  49  
            Conceptos("49").Total = dblMontoValesExento


            'Para que el campo 49, si obtenga del acumulado del mes 49 + EX49
            Conceptos("EX49").Total = dblMontoValesExento
            ' Only the taxable remainder goes into PSGR, which d_51_ISPT_ adds to the tax base. It
            ' accumulates rather than assigns.
            Conceptos("PSGR").Total += Conceptos("45").Total - Conceptos("45").Exento

        End If
        Catch ex As Exception

        ' Reports the error with the worker's Clave and returns without rethrowing.
        MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Resets 45A to 0 first, so any worker that matches no rule ends with 0. Captured Cap1 is
    ''' prorated over the period days for specific companies: category C uses a 30-day month and
    ''' others use the calendar month. Without a capture, only company 006 category C gets a value:
    ''' 10% of salary, capped. The result is always fully taxable, and unlike concept 45 it does not
    ''' touch PGR1 or PSGR.
    ''' </summary>
    Function p_45A_ComplementoVales( _
                                     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                     ) As Object 'Implements I_FORMULARIO.p_45A_ComplementoVales
        Try


            Dim Conceptos = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR
            Dim Anteriores = mANUALES
            Dim Periodo = mPERIODO

            Conceptos("45A").Total = 0
            Trabajador.LoadKardexBasico()  'Carga Datos 

            Dim dblDiasPeriodo As Double
            Dim dblDiasDespensaAnterior As Double
            Dim dblDiasDespensaTotal As Double
            Dim intDiasdelMes As Integer

            intDiasdelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Same day count as in p_45_ValesDespensa: DVIG+DVAC+SEPD+DPEND−DAUS+DIASO.
            dblDiasPeriodo = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total
            dblDiasPeriodo -= Conceptos("DAUS").Total
            dblDiasPeriodo += Conceptos("DIASO").Total

            dblDiasDespensaAnterior = Anteriores("DVIG").AcumuladoMensual + Anteriores("DVAC").AcumuladoMensual + Anteriores("SEPD").AcumuladoMensual + Anteriores("DPEND").AcumuladoMensual
            dblDiasDespensaAnterior -= Anteriores("DAUS").AcumuladoMensual
            dblDiasDespensaAnterior += Anteriores("DIASO").AcumuladoMensual

            dblDiasDespensaTotal = dblDiasPeriodo + dblDiasDespensaAnterior

            Dim dblAplicaUMA As Double
            Dim dblExentoUMA_Mensual As Double


            'UMA o s.m.
            dblAplicaUMA = IIf(Conceptos("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Rate times period days; it is recomputed and rounded in the only branch that uses
            ' it.
            dblExentoUMA_Mensual = dblAplicaUMA * dblDiasPeriodo

            If Conceptos("45A").Capturado Then

                If Trabajador.ClaveCompania.Trim = "001" Or Trabajador.ClaveCompania.Trim = "004" Then
                    If Trabajador.CategoriaFactor.Trim = "C" Then
                        ' For example, Cap1 900 and 15 days give 900/30×15=450 for category C. A
                        ' non-C worker in a 31-day month gets 900/31×15, about 435.48.
                        Conceptos("45A").Total = Conceptos("45A").Cap1 / 30 * dblDiasPeriodo
                    Else
                        Conceptos("45A").Total = Conceptos("45A").Cap1 / intDiasdelMes * dblDiasPeriodo
                    End If
                End If

                'Regular
                If Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim = "005" Then
                    If Trabajador.CategoriaFactor.Trim = "C" Then
                        Conceptos("45A").Total = Conceptos("45A").Cap1 / 30 * dblDiasPeriodo
                    Else
                        Conceptos("45A").Total = Conceptos("45A").Cap1 / intDiasdelMes * dblDiasPeriodo
                    End If

                End If

                If Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim = "012" Then
                    If Trabajador.CategoriaFactor.Trim = "C" Then
                        Conceptos("45A").Total = Conceptos("45A").Cap1 / 30 * dblDiasPeriodo
                    Else
                        Conceptos("45A").Total = Conceptos("45A").Cap1 / intDiasdelMes * dblDiasPeriodo
                    End If
                End If

                If Trabajador.ClaveCompania.Trim = "002" Or Trabajador.ClaveCompania.Trim = "003" Then
                    If Trabajador.CategoriaFactor.Trim = "C" Then
                        Conceptos("45A").Total = Conceptos("45A").Cap1 / 30 * dblDiasPeriodo
                    Else
                        Conceptos("45A").Total = Conceptos("45A").Cap1 / intDiasdelMes * dblDiasPeriodo
                    End If
                End If

                ' For company 006, a captured value applies only to category S, over the calendar
                ' month.
                If Trabajador.ClaveCompania.Trim = "006" Then
                    If Trabajador.CategoriaFactor.Trim = "S" Then
                        Conceptos("45A").Total = Conceptos("45A").Cap1 / intDiasdelMes * dblDiasPeriodo
                    End If
                End If
            Else
                If Trabajador.ClaveCompania.Trim = "006" Then
                    If Trabajador.CategoriaFactor.Trim = "C" Then
                        dblAplicaUMA = IIf(Conceptos("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        dblExentoUMA_Mensual = dblAplicaUMA * dblDiasPeriodo
                        dblExentoUMA_Mensual = Math.Round(dblExentoUMA_Mensual, 0)
                        ' For example, SueldoDiario 500 and 15 days give 750. A rate of 100 gives
                        ' a cap of 1500, so 750 stays.
                        Conceptos("45A").Total = Trabajador.SueldoDiario * 0.1 * (dblDiasPeriodo)
                        If Conceptos("45A").Total > dblExentoUMA_Mensual Then
                            Conceptos("45A").Total = dblExentoUMA_Mensual
                        End If
                    End If
                End If
            End If

            ' The exempt part is forced to 0, so Gravado always equals Total.
            Conceptos("45A").Exento = 0
            Conceptos("45A").Gravado = Conceptos("45A").Total - Conceptos("45A").Exento

        Catch ex As Exception

            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Acts only when Subsidio_Incap is nonzero. Total comes from the first nonzero capture: Cap1
    ''' as days at 40% of daily salary, else Cap2 times daily salary, else Cap3 as an amount. For
    ''' example, SueldoDiario 300 with Cap1 3 gives 360. With no capture, Total keeps its prior
    ''' value. Setting 1 makes it fully taxable, setting 2 fully exempt, and any other nonzero
    ''' setting leaves Exento and Gravado unchanged.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_( _
                                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
           ) As Object 'Implements I_FORMULARIO.p_46_SUBSIDIO_POR_INCAP_
        Try
            Dim Conceptos = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR

            'Calculo de sueldo por incapacidades
            If gPARAMS02.Subsidio_Incap <> 0 Then
                If Conceptos("46").Cap1 <> 0 Then               'Verifica si trae capturado el numero de dias
                    Conceptos("46").Total = Trabajador.SueldoDiario * 0.4 * Conceptos("46").Cap1
                Else
                    If Conceptos("46").Cap2 <> 0 Then           'Verifica si trae capturado el Porcentaje
                        ' Cap2 multiplies SueldoDiario directly; for example, Cap2 2 with a salary
                        ' of 300 gives 600.
                        Conceptos("46").Total = Trabajador.SueldoDiario * Conceptos("46").Cap2
                    Else
                        If Conceptos("46").Cap3 <> 0 Then       'Verifica si trae capturado el Importe total     
                            Conceptos("46").Total = Conceptos("46").Cap3
                        End If
                    End If
                End If

                If gPARAMS02.Subsidio_Incap = 1 Then
                    Conceptos("46").Exento = 0
                    Conceptos("46").Gravado = Conceptos("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    Conceptos("46").Exento = Conceptos("46").Total
                    Conceptos("46").Gravado = 0
                End If


            End If


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 or Cap3, then is added to PGR1 and marked fully
    ''' taxable. With no capture, the existing Total is what gets added.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_( _
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
         ) As Object 'Implements I_FORMULARIO.p_50_AJUSTE_SUELDOS_NETOS_
        Try
            Dim Conceptos = mCONCEPTOS

            If Conceptos("50").Cap1 <> 0 Then
                Conceptos("50").Total = Conceptos("50").Cap1
            Else
                If Conceptos("50").Cap2 <> 0 Then
                    Conceptos("50").Total = Conceptos("50").Cap2
                Else
                    If Conceptos("50").Cap3 <> 0 Then
                        Conceptos("50").Total = Conceptos("50").Cap3
                    End If
                End If
            End If
            ' PGR1 is part of the base that d_51_ISPT_ taxes.
            Conceptos("PGR1").Total += Conceptos("50").Total
            Conceptos("50").Exento = 0
            Conceptos("50").Gravado = Conceptos("50").Total - Conceptos("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_50: the first nonzero capture becomes Total, the Total is added to PGR1,
    ''' and all of it is taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit( _
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                     ) As Object 'Implements I_FORMULARIO.p_56B_RembolsoInfonavit
        Try
            Dim Conceptos = mCONCEPTOS
            If Conceptos("56B").Cap1 <> 0 Then
                Conceptos("56B").Total = Conceptos("56B").Cap1
            Else
                If Conceptos("56B").Cap2 <> 0 Then
                    Conceptos("56B").Total = Conceptos("56B").Cap2
                Else
                    If Conceptos("56B").Cap3 <> 0 Then
                        Conceptos("56B").Total = Conceptos("56B").Cap3
                    End If
                End If
            End If

            Conceptos("PGR1").Total += Conceptos("56B").Total
            Conceptos("56B").Exento = 0
            Conceptos("56B").Gravado = Conceptos("56B").Total - Conceptos("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When 890Z is captured its Total becomes Cap1; otherwise nothing changes. Exento and Gravado
    ''' are never set here.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   ) As Object 'Implements I_FORMULARIO.p_890Z_AJUSTE_
        Try

            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS

            'Registro del 890Z
            If Conceptos("890Z").Capturado = True Then
                Conceptos("890Z").Total = Conceptos("890Z").Cap1
            End If

        Catch ex As Exception

            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' When 590Z is captured its Total becomes Cap1; otherwise nothing changes.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   ) As Object 'Implements I_FORMULARIO.d_590Z_AJUSTE_
        Try

            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS

            'Registro del 590Z
            If Conceptos("590Z").Capturado = True Then
                Conceptos("590Z").Total = Conceptos("590Z").Cap1
            End If

        Catch ex As Exception

            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes 51B. A capture uses Cap1. Otherwise, for each of 08A, 31 (net of EX31) and 31A
    ''' whose Reglamento is 86, the amount is turned into a monthly equivalent (amount/365×30.4) and
    ''' added to SueldoDiario×30. The tax from CalculoReglamento113SinSubsEmp_ is taken with and
    ''' without it, and the ratio of the tax difference to the monthly equivalent is applied to the
    ''' full amount. For example, 3650 gives 304; a tax difference of 60.8 gives a factor of 0.2 and
    ''' 730. The contributions are summed and floored at 0.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       ) As Object 'Implements I_FORMULARIO.d_51x_REGLAMENTO_86_PTU_

        ' The tax without the extra is computed once and serves as the baseline for all three
        ' concepts. ISPT_Con_PTU is recalculated for each concept, so its ISPT reflects only the
        ' latest call.
        Dim ISPT_Sin_PTU As New CLS_IMPUESTOS
        Dim ISPT_Con_PTU As New CLS_IMPUESTOS
        Dim TasaPTU As New CLS_IMPUESTOS

        Try
            Dim Conceptos = mCONCEPTOS
            Dim intDiasmes As Integer
            Dim SDI_Trabajador As Double
            Dim SDI_PTU As Double
            Dim dblMontoPTU_86 As Double
            Dim dblMontoPTU_86_Ant As Double
            Dim ValorPTU As Double
            Dim TasacalculoPTU As Double
            Dim ISPTcal_PTU As Double
            Dim Aguinaldo_Sin_Exento As Double
            Dim Aguinaldo_Con_Exento As Double
            Dim Diferencia_ISR_PTU As Double
            Dim Factor_PTU As Double

            intDiasmes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            'SDI
            SDI_Trabajador = mTRABAJADOR.SueldoDiario * 30
            dblMontoPTU_86 = 0
            dblMontoPTU_86_Ant = 0

            'CALCULO ISPT - 113 -
            ISPT_Sin_PTU.CalculoReglamento113SinSubsEmp_(SDI_Trabajador)

            'Evalua que capture la PTU 51B
            If Conceptos("51B").Capturado = True Then
                ' A capture skips every Reglamento 86 calculation.
                Conceptos("51B").Total = Conceptos("51B").Cap1
            Else

                'Evalua que traiga Concepto 08A
                If Conceptos("08A").Reglamento = 86 Then
                    ValorPTU = Conceptos("08A").Total
                    TasacalculoPTU = ValorPTU / 365 * 30.4
                    SDI_PTU = SDI_Trabajador + TasacalculoPTU
                    ISPT_Con_PTU.CalculoReglamento113SinSubsEmp_(SDI_PTU) 'Calculo del ISPT + PTU
                    ' Holds the extra tax caused by adding the monthly equivalent to the monthly
                    ' salary.
                    Aguinaldo_Con_Exento = ISPT_Con_PTU.ISPT - ISPT_Sin_PTU.ISPT

                    ' A zero monthly equivalent contributes 0 instead of dividing by zero.
                    If TasacalculoPTU <> 0 Then
                        Factor_PTU = Aguinaldo_Con_Exento / TasacalculoPTU
                        ' The 08A result is kept apart, in dblMontoPTU_86_Ant, and joined with the
                        ' 31 and 31A sum when 51B is registered.
                        dblMontoPTU_86_Ant = ValorPTU * Factor_PTU
                    Else
                        dblMontoPTU_86_Ant = 0
                    End If

                Else
                    dblMontoPTU_86_Ant = 0
                End If


                'Evalua que trae concepto 31 
                If Conceptos("31").Reglamento = 86 Then
                    ' Concept 31 contributes only its part above EX31.
                    ValorPTU = Conceptos("31").Total - Conceptos("EX31").Total
                    TasacalculoPTU = ValorPTU / 365 * 30.4
                    SDI_PTU = SDI_Trabajador + TasacalculoPTU
                    ISPT_Con_PTU.CalculoReglamento113SinSubsEmp_(SDI_PTU) 'Calculo del ISPT + PTU
                    Aguinaldo_Con_Exento = ISPT_Con_PTU.ISPT - ISPT_Sin_PTU.ISPT

                    If TasacalculoPTU <> 0 Then
                        Factor_PTU = Aguinaldo_Con_Exento / TasacalculoPTU
                        dblMontoPTU_86 += ValorPTU * Factor_PTU
                    Else
                        dblMontoPTU_86 += 0
                    End If

                Else
                    dblMontoPTU_86 += 0
                End If

                'Evalua que trae concepto 31A 'Parte Fiscal
                If Conceptos("31A").Reglamento = 86 Then
                    ValorPTU = Conceptos("31A").Total
                    TasacalculoPTU = ValorPTU / 365 * 30.4
                    SDI_PTU = SDI_Trabajador + TasacalculoPTU
                    ISPT_Con_PTU.CalculoReglamento113SinSubsEmp_(SDI_PTU) 'Calculo del ISPT + PTU
                    Aguinaldo_Con_Exento = ISPT_Con_PTU.ISPT - ISPT_Sin_PTU.ISPT

                    If TasacalculoPTU <> 0 Then
                        Factor_PTU = Aguinaldo_Con_Exento / TasacalculoPTU
                        dblMontoPTU_86 += ValorPTU * Factor_PTU
                    Else
                        dblMontoPTU_86 += 0
                    End If

                Else
                    dblMontoPTU_86 += 0
                End If

                'Registra la PTU
                Conceptos("51B").Total = dblMontoPTU_86 + dblMontoPTU_86_Ant
                If Conceptos("51B").Total < 0 Then
                    Conceptos("51B").Total = 0
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Delegates the whole table-based tax calculation to CalculaISRNominaSegunTabla and only
    ''' reports errors.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                 ) As Object 'Implements I_FORMULARIO.d_51_ISPT_SegunTabla


        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Main tax routine. The base is the month-to-date PGR1 plus PSGR, projected over DiasProyecta
    ''' before month end. IMP1 comes from table 113 and CRED from the CuotaFija of table 115.
    ''' IMP1−CRED goes to 51 when positive and to 51A when negative; when it is exactly zero,
    ''' neither is touched. Month-end rules handle a negative IMP1, and captured 51 or 51A values
    ''' override everything.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                 ) As Object 'Implements I_FORMULARIO.d_51_ISPT_

        Try
            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS
            Dim Periodo = mPERIODO
            Dim Anteriores = mANUALES

            Dim Limite_Inferior, Cantidad_Fija As Double
            Dim Porc_Excedente, Cantidad_Excedente As Double

            Dim dblISRTotal As Double
            Dim dblSUBSIDIOTotal As Double
            Dim dblCreditoTotal As Double
            Dim dblTablaSueldos As Double
            Dim dblDiasIMSS As Double
            Dim dblDiasMes As Double
            Dim dblIMPUESTOCorrecto As Double

            ' Projection length in days, used to scale a partial-month gross up to a month and to
            ' prorate back down.
            dblDiasMes = gPARAMS02.DiasProyecta

            ' IMSS days count DIASC, not DIASO, and subtract DAUS.
            dblDiasIMSS = Conceptos("DVIG").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total + Conceptos("DIASC").Total
            dblDiasIMSS -= Conceptos("DAUS").Total

            Dim dblDiasIMSS_Anterior As Double

            dblDiasIMSS_Anterior = Anteriores("DVIG").AcumuladoMensual + Anteriores("SEPD").AcumuladoMensual + Anteriores("DPEND").AcumuladoMensual + Anteriores("DVAC").AcumuladoMensual + Anteriores("DIASC").AcumuladoMensual
            dblDiasIMSS_Anterior -= Anteriores("DAUS").AcumuladoMensual

            Dim dblDiasIMSS_Total As Double
            dblDiasIMSS_Total = dblDiasIMSS + dblDiasIMSS_Anterior

            ' Without any gross in PGR1 or PSGR, IMP1, SUBS and CRED are zeroed instead.
            If Conceptos("PGR1").Total + Conceptos("PSGR").Total > 0 Then
                If Periodo.IsMesFin Then
                    ' At month end the base is the actual month-to-date gross. Otherwise it is
                    ' projected: the combined gross is divided by the month-to-date days, then
                    ' multiplied by DiasProyecta. Example: 6000 over 15 days at 30.4 gives 12160.
                    ' With no IMSS days the base is 0.
                    dblTablaSueldos = IIf(dblDiasIMSS > 0, Anteriores("PGR1").AcumuladoMensual + Conceptos("PGR1").Total + Anteriores("PSGR").AcumuladoMensual + Conceptos("PSGR").Total, 0)
                Else
                    dblTablaSueldos = IIf(dblDiasIMSS > 0, (Anteriores("PGR1").AcumuladoMensual + Conceptos("PGR1").Total + Anteriores("PSGR").AcumuladoMensual + Conceptos("PSGR").Total) / dblDiasIMSS_Total * dblDiasMes, 0)
                End If

                ' A captured PGR1 (the first nonzero of Cap1 to Cap3) becomes both PGR1 and the
                ' base, replacing the projection.
                If Conceptos("PGR1").Cap1 <> 0 Then
                    Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                    dblTablaSueldos = Conceptos("PGR1").Total
                Else
                    If Conceptos("PGR1").Cap2 <> 0 Then
                        Conceptos("PGR1").Total = Conceptos("PGR1").Cap2
                        dblTablaSueldos = Conceptos("PGR1").Total
                    Else
                        If Conceptos("PGR1").Cap3 <> 0 Then
                            Conceptos("PGR1").Total = Conceptos("PGR1").Cap3
                            dblTablaSueldos = Conceptos("PGR1").Total
                        End If
                    End If
                End If
                Dim Tablas113 As CLS_TABLAS_IMPUESTOS
                Dim Tablas114 As CLS_TABLAS_IMPUESTOS
                Dim Tablas115 As CLS_TABLAS_IMPUESTOS
                ' Each table row is looked up by the base.
                Tablas113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblTablaSueldos)
                Tablas114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblTablaSueldos)
                Tablas115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblTablaSueldos)


                Limite_Inferior = Tablas113.LimiteInferior
                Cantidad_Fija = Tablas113.CuotaFija
                Porc_Excedente = Tablas113.Excedente / 100
                ' For example, base 12160, LimiteInferior 10000, Excedente 20 and CuotaFija 1000
                ' give 2160×0.2+1000=1432.
                dblISRTotal = (dblTablaSueldos - Limite_Inferior) * Porc_Excedente + Cantidad_Fija

                ' At month end, tax already withheld this month is subtracted, so this period
                ' carries the remainder. Otherwise the monthly tax is prorated to the period's
                ' IMSS days: 1432/30.4×15 is about 706.58.
                If Periodo.IsMesFin Then
                    dblISRTotal = dblISRTotal - Anteriores("IMP1").AcumuladoMensual
                Else
                    dblISRTotal = (dblISRTotal / dblDiasMes) * dblDiasIMSS
                End If

                ' A captured IMP1 replaces the computed tax.
                Conceptos("IMP1").Total = dblISRTotal
                'Siempre le toma el valor Capturado
                If Conceptos("IMP1").Capturado Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
                End If

                '113 segun la Ley
                'Registro del Subsidio
                Conceptos("SUBS").Total = 0


                ' Credit is the CuotaFija of table 115. At month end the accumulated CRED is
                ' subtracted and the result prorated by IMSS days over Periodo.Dias; otherwise it
                ' is prorated over DiasProyecta.
                dblCreditoTotal = Tablas115.CuotaFija
                If Periodo.IsMesFin Then
                    dblCreditoTotal -= Anteriores("CRED").AcumuladoMensual
                    dblCreditoTotal = (dblCreditoTotal / Periodo.Dias) * dblDiasIMSS
                Else
                    dblCreditoTotal = (dblCreditoTotal / dblDiasMes) * dblDiasIMSS
                End If

                'Registro de Credito al Salario
                Conceptos("CRED").Total = dblCreditoTotal

                If Conceptos("CRED").Capturado Then
                    Conceptos("CRED").Total = Conceptos("CRED").Cap1
                End If

            Else
                Conceptos("IMP1").Total = 0
                Conceptos("SUBS").Total = 0
                Conceptos("CRED").Total = 0
            End If


            ' For example, IMP1 700 and CRED 200 give 51=500; IMP1 100 and CRED 300 give 51A=−200.
            dblIMPUESTOCorrecto = Conceptos("IMP1").Total - Conceptos("CRED").Total
            If dblIMPUESTOCorrecto > 0 Then
                Conceptos("51").Total = dblIMPUESTOCorrecto
                Conceptos("51A").Total = 0
            ElseIf dblIMPUESTOCorrecto < 0 Then
                Conceptos("51").Total = 0
                Conceptos("51A").Total = dblIMPUESTOCorrecto
            End If

            ' Month-end adjustment only when there are positive perceptions.
            If Periodo.IsMesFin And Conceptos("PERC").Total > 0 Then

                Dim intDiasMes As Integer
                intDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim dblDiasaFactor As Double
                dblDiasaFactor = 0

                ' Factor days are DVIG+SEPD+DPEND+DVAC−DAUS−|DINCAP|, current plus accumulated;
                ' DINCAP counts by absolute value whatever its sign.
                dblDiasaFactor += Conceptos("DVIG").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total
                dblDiasaFactor -= Conceptos("DAUS").Total + IIf(Conceptos("DINCAP").Total < 0, (Conceptos("DINCAP").Total * -1), Conceptos("DINCAP").Total)

                dblDiasaFactor += Anteriores("DVIG").AcumuladoMensual + Anteriores("SEPD").AcumuladoMensual + Anteriores("DPEND").AcumuladoMensual + Anteriores("DVAC").AcumuladoMensual
                dblDiasaFactor -= Anteriores("DAUS").AcumuladoMensual + IIf(Anteriores("DINCAP").AcumuladoMensual < 0, (Anteriores("DINCAP").AcumuladoMensual * -1), Anteriores("DINCAP").AcumuladoMensual)


                ' A negative IMP1 with Aplica_Dev_ISR moves its absolute value to 800, clears 51,
                ' and sets 51A to the negated CRED prorated by factor days over calendar days. For
                ' example, CRED 300 with 31 of 31 days gives −300.
                If Trabajador.Aplica_Dev_ISR And Conceptos("IMP1").Total < 0 Then  'Sí es NEGATIVO el ISR -

                    Conceptos("800").Total = Conceptos("IMP1").Total * -1
                    Conceptos("51").Total = 0
                    Conceptos("51A").Total = ((Conceptos("CRED").Total / intDiasMes) * dblDiasaFactor) * (-1)

                    If Conceptos("PERC").Total <= 0 Then
                        Conceptos("IMP1").Total = 0
                        Conceptos("CRED").Total = 0
                        Conceptos("800").Total = 0
                    End If

                ElseIf Trabajador.Aplica_Dev_ISR = False And Conceptos("IMP1").Total < 0 Then
                    Conceptos("IMP1").Total = 0
                    Conceptos("CRED").Total = 0
                    Conceptos("51").Total = 0
                    Conceptos("51A").Total = 0
                End If
            End If


            ' Captured values are applied last and in this order, so when both are captured, 51
            ' ends at 0 and 51A at its Cap1.
            If Conceptos("51").Capturado Then
                Conceptos("51").Total = Conceptos("51").Cap1
                Conceptos("51A").Total = 0
            End If

            If Conceptos("51A").Capturado Then
                Conceptos("51").Total = 0
                Conceptos("51A").Total = Conceptos("51A").Cap1
            End If

        Catch ex As Exception
            ' Reports the error with the worker's Clave; the concepts keep whatever was written
            ' before the failure.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
