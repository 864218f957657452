' Computes individual payroll concepts for one worker and period. Each method reads and writes
' Total, Exento and Gravado on entries of the shared mCONCEPTOS collection, keyed by concept code,
' and the results live there rather than being returned. Order matters: p_50, p_56B and p_45 add
' into PGR1 or PSGR, which d_51_ISPT_ and d_51_ISPT_Proyecta later read as the taxable base, and
' p_44Z empties 44, 44A and 28 into 44Z. Captured entries (Capturado, Cap1 to Cap3) generally
' override calculated values, month-to-date figures come from AcumuladoMensual in mANUALES, and
' rates come from gPARAMS02. Every method catches any exception and shows it in a MessageBox
' without rethrowing, so totals written before the failing step stay in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Moves the amounts of 44, 44A and 28 into 44Z and clears the three sources. It must run after
    ''' they are computed and before anything else reads them. A second non-captured run gives 44Z =
    ''' 0, because the sources were already zeroed.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, the first nonzero of Cap1, Cap2 and Cap3 becomes the total. If
                ' all three are zero, Total keeps whatever value it already had.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 = 100, 44A = 50 and 28 = 25 give 44Z = 175.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                .Item("44").Total = 0

                .Item("44A").Total = 0
                .Item("28").Total = 0
                ' Exento and Gravado are both cleared on every path, whatever Total ends up being.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the voucher concept 45 and its exempt part, then mirrors the exempt part into 49 and
    ''' EX49 and adds the taxable remainder to PSGR. The exempt part is capped by a monthly limit
    ''' reduced by exempt vouchers already accumulated this month.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try

            Dim vPERIODO As CLS_PERIODO
            Dim vCONCEPTOs As CLS_COLLECTION_CONCEPTOS
            Dim vMANUALES As CLS_COLLECTION_CONCEPTOS
            Dim vCantPer As Double, vUmaTrabajador As Double, vValesExentos As Double, vLimiteValesExentos As Double
            Dim vValesCapturados As Double, vValesGravados As Double, vExcedente As Double

            vPERIODO = mPERIODO
            vTRABAJADOR = mTRABAJADOR
            vCONCEPTOs = mCONCEPTOS
            vMANUALES = mANUALES

            Dim vMontoVales As Double, vUMA As Double, vSalMin As Double, vSalarioEvaluar As Double, vUMA_SalMin As Double, vLimite As Double
            Dim vDiasMesBase As Double

            ' Two different flags choose between UMA_Diario and SalarioMinimoDf. AplicaUma = "SI"
            ' drives the cap on the calculated amount, and Exento_UMA drives the exempt limit.
            vUMA = IIf(vCONCEPTOs("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            vUMA_SalMin = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Thirty days of the chosen daily rate. Only the non-captured path uses it, as an
            ' upper bound on the voucher amount.
            vDiasMesBase = vUMA * 30

            ' Example: rate 100 gives a limit of 3000. With 2500 already accumulated in EX49 this
            ' month, 500 remains. With 3200 accumulated, the result of -200 is clamped to 0, so
            ' nothing more is exempt.
            vLimite = vUMA_SalMin * 30

            vLimite = vLimite - vMANUALES("EX49").AcumuladoMensual

            vLimite = IIf(vLimite <= 0, 0, vLimite)
            ' Captured path: Cap1 is the full voucher amount and the exempt part is the smaller of
            ' Cap1 and the limit. For example, Cap1 800 with limit 500 gives Exento 500 and adds
            ' 300 to PSGR.
            If vCONCEPTOs("45").Capturado Then
                vValesCapturados = vCONCEPTOs("45").Cap1
                If vValesCapturados > vLimite Then
                    vValesExentos = vLimite
                Else
                    vValesExentos = vValesCapturados
                End If
                vCONCEPTOs("45").Total = vValesCapturados
                vCONCEPTOs("45").Exento = vValesExentos
                vCONCEPTOs("49").Total = vValesExentos
                vCONCEPTOs("EX49").Total = vValesExentos
                ' Uses += so PSGR can gather taxable parts from several concepts. Calling this
                ' method twice in one run adds the excess twice.
                vCONCEPTOs("PSGR").Total += vCONCEPTOs("45").Total - vCONCEPTOs("45").Exento

            Else

                ' Only categories whose first character is "S" get a calculated amount. For any
                ' other category vMontoVales stays 0, so the block below writes nothing.
                If Mid(vPERIODO.Categoria, 1, 1) = "S" Then ' solo sindicalizado
                    Dim vVALES As Double, vSueldoDiario As Double

                    ' A CategoriaFactor of "S" selects ValesDespensaSc, and any other value
                    ' selects ValesDespensaCc.
                    vVALES = IIf(vTRABAJADOR.CategoriaFactor.Trim = "S", gPARAMS02.ValesDespensaSc, gPARAMS02.ValesDespensaCc)


                    ' Prorates the monthly parameter to 7 days; for example, 3000 / 30 * 7 = 700.
                    vMontoVales = vVALES / 30 * 7
                    ' This uncapped value is written first. It is overwritten with the capped
                    ' amount when the block below runs.
                    vCONCEPTOs("45").Total = vMontoVales

                    ' Example: rate 20 gives a cap of 600, so 700 becomes 600 before the exempt
                    ' limit is applied.
                    If vMontoVales > vDiasMesBase Then
                        vMontoVales = vDiasMesBase
                    End If


                    If vMontoVales > vLimite Then
                        vValesExentos = vLimite
                    Else
                        vValesExentos = vMontoVales
                    End If
                End If

                ' Totals are written only for a positive amount. Otherwise 45, 49, EX49 and PSGR
                ' keep their earlier values.
                If vMontoVales > 0 Then
                    vCONCEPTOs("45").Total = vMontoVales
                    vCONCEPTOs("45").Exento = vValesExentos
                    vCONCEPTOs("49").Total = vValesExentos
                    vCONCEPTOs("EX49").Total = vValesExentos
                    vCONCEPTOs("PSGR").Total += vCONCEPTOs("45").Total - vCONCEPTOs("45").Exento
                End If
            End If

        Catch ex As Exception
            ' vTRABAJADOR is declared before the Try block so this message can include the
            ' worker's Clave.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement 45A, which is prorated to the days worked in the period.
    ''' Which formula applies depends on company, branch and CategoriaFactor, and the whole amount
    ''' is always taxable.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                ' Cleared first, so any company, branch or category not matched below ends with
                ' 45A = 0.
                .Item("45A").Total = 0
                vTRABAJADOR.LoadKardexBasico()

                Dim vNumDiasMesBase As Double, vDiasPeriodo As Double, vDiasPeriodoA As Double, vDiasMesBaseTotal As Double

                'VERIFICAR UMA DE ACUERDO A CONCEPTO
                vNumDiasMesBase = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))

                ' Example: DVIG 7, DVAC 0, SEPD 0, DPEND 0, DAUS 1 and DIASO 0 give 6 days in the
                ' period.
                vDiasPeriodo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                vDiasPeriodo = vDiasPeriodo - .Item("DAUS").Total
                vDiasPeriodo = vDiasPeriodo + .Item("DIASO").Total

                ' The same day count, taken from this month's earlier periods.
                vDiasPeriodoA = vMANUALES("DVIG").AcumuladoMensual + vMANUALES("DVAC").AcumuladoMensual + vMANUALES("SEPD").AcumuladoMensual + vMANUALES("DPEND").AcumuladoMensual
                vDiasPeriodoA = vDiasPeriodoA - vMANUALES("DAUS").AcumuladoMensual
                vDiasPeriodoA = vDiasPeriodoA + vMANUALES("DIASO").AcumuladoMensual

                vDiasMesBaseTotal = vDiasPeriodo + vDiasPeriodoA
                Dim vUMA As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Daily rate times the period's days. It is used only as the cap in the
                ' non-captured branch for company "006".
                Dim vDiasMesBase As Double = vUMA * vDiasPeriodo


                ' Captured path: Cap1 is treated as a monthly amount. Category "C" divides it by
                ' 30, and other categories divide it by the number of days in the month of
                ' FechaInicial. Example: Cap1 3100, a 31-day month and 6 days give 600 for non-"C"
                ' and 620 for "C".
                If .Item("45A").Capturado Then
                    ' Companies "001", "004", "002", "003", and company "005" with branch "005" or
                    ' "012", all use the same two formulas. Any other company or branch, except
                    ' "006", stays at 0.
                    If vTRABAJADOR.ClaveCompania.Trim = "001" Or vTRABAJADOR.ClaveCompania.Trim = "004" Then
                        If vTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * vDiasPeriodo
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / vNumDiasMesBase * vDiasPeriodo
                        End If
                    End If

                    If vTRABAJADOR.ClaveCompania.Trim = "005" And vTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If vTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * vDiasPeriodo
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / vNumDiasMesBase * vDiasPeriodo
                        End If
                    End If
                    If vTRABAJADOR.ClaveCompania.Trim = "005" And vTRABAJADOR.ClaveSucursal.Trim = "012" Then
                        If vTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * vDiasPeriodo
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / vNumDiasMesBase * vDiasPeriodo
                        End If
                    End If
                    If vTRABAJADOR.ClaveCompania.Trim = "002" Or vTRABAJADOR.ClaveCompania.Trim = "003" Then
                        If vTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * vDiasPeriodo
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / vNumDiasMesBase * vDiasPeriodo
                        End If
                    End If
                    ' For company "006", only category "S" is prorated. A captured amount for
                    ' category "C" here stays at 0.
                    If vTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If vTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = .Item("45A").Cap1 / vNumDiasMesBase * vDiasPeriodo
                        End If
                    End If

                Else
                    ' Not captured: only company "006" with category "C" gets a value, namely 10%
                    ' of SueldoDiario per day, capped at rate times days. Example: SueldoDiario
                    ' 500 and 6 days give 300. With a rate of 100 the cap is 600 and 300 stays;
                    ' with a rate of 40 the cap is 240, so the total becomes 240.
                    If vTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If vTRABAJADOR.CategoriaFactor.Trim = "C" Then 'AGREGADO CALCULO SALARIO DIARIO
                            vUMA = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            vDiasMesBase = vUMA * vDiasPeriodo

                            .Item("45A").Total = vTRABAJADOR.SueldoDiario * 0.1 * vDiasPeriodo

                            If .Item("45A").Total > vDiasMesBase Then
                                .Item("45A").Total = vDiasMesBase
                            End If

                        End If
                    End If
                End If
                ' Exento is zeroed, so Gravado always equals Total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the incapacity subsidy 46 from captured inputs. It runs only when the global
    ''' Subsidio_Incap is nonzero.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap <> 0 Then

                    ' Cap1 is multiplied by 40% of SueldoDiario, Cap2 by the full SueldoDiario,
                    ' and Cap3 is taken as an amount. Example: SueldoDiario 500 and Cap1 3 give
                    ' 600. If all three are zero, Total keeps its prior value. A Subsidio_Incap
                    ' other than 1 or 2 sets Total but leaves Exento and Gravado untouched.
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = vTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = vTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    'Aplica Subsidio POR INCAP como 1- Gravado
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    'Aplica Subsidio POR INCAP como 2- Exento
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets adjustment 50 from the first nonzero captured value, adds it to PGR1 and treats it as
    ''' fully taxable. It must run before the tax methods read PGR1.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            vCONCEPTOS = mCONCEPTOS

            Dim vUMA As Double, vUMAEx As Double, vLimiteExento As Double
            Dim vNumFila As Integer, vExentoCalculado As Double, vGravadoCalculado As Double
            With vCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' Adds Total even when no Cap was nonzero, in which case Total's previous value is
                ' added.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as concept 50, applied to 56B: the first nonzero Cap becomes the total, it is
    ''' added to PGR1, and it is all taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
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
    ''' Sets 890Z to Cap1 only when captured. Otherwise its Total is left as it was.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With vCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 590Z to Cap1 only when captured. Otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With vCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the tax for 08A, 31 and 31A when their Reglamento is 86, and stores the sum in
    ''' 51B. For each amount, a monthly share is amount / 365 * 30.4. Tax on the 30-day salary plus
    ''' that share, minus tax on the salary alone, divided by the share, gives a rate that is
    ''' applied to the whole amount. Example: share 304 and a tax difference of 30.4 give a rate of
    ''' 0.1, so an amount of 3650 yields 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vSueldosTotal As Double, vBaseGravables As Double, vAguinaldoTotal As Double, vCreditosTotales As Double
        Dim vISRCalculadoGDF As Double, vISrCalculadoAguinaldoPTU As Double, vDIferenciaISR As Double, vIsrCalculadoAG_PTUProyectado As Double
        Dim vFactorCalculoAguinaldoPTU As Double, vISRAguinaldoPTUProyectado As Double
        Dim vSueldos As CLS_COLLECTION_CONCEPTOS
        Dim vSueldos_30 As Double
        Dim vISR As New CLS_IMPUESTOS
        Dim vISRAguinaldoPTU As New CLS_IMPUESTOS
        Dim vISRSinCreditosAguinaldoPTU As New CLS_IMPUESTOS
        Dim vISRTotales As Double
        Dim vISRaamostrar As Double, vISRPTU As Double
        Dim vNumDiasMesBase As Integer
        Try
            vCONCEPTOS = mCONCEPTOS
            'Calculo con ISR normal 
            vNumDiasMesBase = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The 30-day salary is the base for each comparison. Its tax is calculated once into
            ' vISR and subtracted for every amount.
            vSueldos_30 = mTRABAJADOR.SueldoDiario * 30
            vISRaamostrar = 0
            vISRPTU = 0
            vISR.CalculoReglamento113SinSubsEmp_(vSueldos_30)

            With vCONCEPTOS
                ' A captured 51B takes Cap1 and skips the whole estimate.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' The 08A result goes to vISRPTU, while 31 and 31A add into vISRaamostrar. The
                    ' two are summed at the end.
                    If .Item("08A").Reglamento = 86 Then
                        vSueldosTotal = .Item("08A").Total
                        vFactorCalculoAguinaldoPTU = vSueldosTotal / 365 * 30.4
                        vIsrCalculadoAG_PTUProyectado = vSueldos_30 + vFactorCalculoAguinaldoPTU
                        vISRAguinaldoPTU.CalculoReglamento113SinSubsEmp_(vIsrCalculadoAG_PTUProyectado)
                        vISRAguinaldoPTUProyectado = vISRAguinaldoPTU.ISPT - vISR.ISPT
                        ' A zero share, for example when the amount is 0, would divide by zero. In
                        ' that case the amount contributes 0.
                        If vFactorCalculoAguinaldoPTU <> 0 Then
                            vFactorCalculoAguinaldoPTU = vISRAguinaldoPTUProyectado / vFactorCalculoAguinaldoPTU
                            vISRPTU = (vSueldosTotal * vFactorCalculoAguinaldoPTU)
                        Else
                            vISRPTU = 0
                        End If

                    Else
                        vISRPTU = 0
                    End If
                    'PTU Anterior
                    If .Item("31").Reglamento = 86 Then
                        ' For 31, only the part above its exempt counterpart EX31 is used.
                        vSueldosTotal = .Item("31").Total - .Item("EX31").Total
                        vFactorCalculoAguinaldoPTU = vSueldosTotal / 365 * 30.4
                        vIsrCalculadoAG_PTUProyectado = vSueldos_30 + vFactorCalculoAguinaldoPTU
                        vISRAguinaldoPTU.CalculoReglamento113SinSubsEmp_(vIsrCalculadoAG_PTUProyectado)
                        vISRAguinaldoPTUProyectado = vISRAguinaldoPTU.ISPT - vISR.ISPT
                        If vFactorCalculoAguinaldoPTU <> 0 Then
                            vFactorCalculoAguinaldoPTU = vISRAguinaldoPTUProyectado / vFactorCalculoAguinaldoPTU
                            vISRaamostrar += (vSueldosTotal * vFactorCalculoAguinaldoPTU)
                        Else
                            vISRaamostrar += 0
                        End If
                    Else
                        vISRaamostrar += 0
                    End If
                    'PTU Actual
                    If .Item("31A").Reglamento = 86 Then
                        vSueldosTotal = .Item("31A").Total
                        vFactorCalculoAguinaldoPTU = vSueldosTotal / 365 * 30.4
                        vIsrCalculadoAG_PTUProyectado = vSueldos_30 + vFactorCalculoAguinaldoPTU
                        ' The same CLS_IMPUESTOS object is recalculated for each amount, and its
                        ' ISPT is read right after each calculation.
                        vISRAguinaldoPTU.CalculoReglamento113SinSubsEmp_(vIsrCalculadoAG_PTUProyectado)
                        vISRAguinaldoPTUProyectado = vISRAguinaldoPTU.ISPT - vISR.ISPT
                        If vFactorCalculoAguinaldoPTU <> 0 Then
                            vFactorCalculoAguinaldoPTU = vISRAguinaldoPTUProyectado / vFactorCalculoAguinaldoPTU
                            vISRaamostrar += (vSueldosTotal * vFactorCalculoAguinaldoPTU)
                        Else
                            vISRaamostrar += 0
                        End If
                    Else
                        vISRaamostrar += 0
                    End If
                    .Item("51B").Total = vISRaamostrar + vISRPTU
                    ' A negative estimate is floored at 0.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole tax calculation to CalculaISRNominaSegunTabla. Being Overridable, a
    ''' derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    'Terminado
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim vTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            'Salario diario grabable
            'Factores de impuesto ( Tabla 555 )
            vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim vLimiteInferior As Double, vCuotaFija As Double, vFactorExecedente As Double
            Dim vExcedente As Double, vImpuesto As Double, vSubsidio As Double, vCredito As Double
            Dim vTABLA As System.Data.DataTable, vSQL As String, vERROR As String
            Dim vISR As CLS_TABLAS_IMPUESTOS, vFILA As DataRow
            Dim vISPT113 As CLS_TABLAS_IMPUESTOS = Nothing
            Dim vISPT114 As CLS_TABLAS_IMPUESTOS = Nothing
            Dim vISPT115 As CLS_TABLAS_IMPUESTOS = Nothing
            Dim vNumFila As Integer
            Dim vAcumuladorISPT As Double, vCalculoImpuesto As Double, vAcumuladorCUN As Double, vCalculoSubsidio As Double
            Dim vDiasProyecta As Double, vDiasPeriodo As Double, vDiasPeriodoA As Double, vDiasMesBaseTotal As Double

            Dim vDiasMesBaseGravable As Double, vDiasAjuste As Double
            Dim vBaseGravable As Double
            Dim vSinGratificacionNeg As Double
            Dim vISR23 As Double
            Dim vCantMax As Integer
            Dim vISRDev As Double, vISRAact As Double

            ' d_51_ISPT_ builds a taxable base from PGR1 plus PSGR, including this month's earlier
            ' periods. It looks up the tax and credit rows and stores IMP1, CRED and their net in
            ' 51 or 51A. At month end it also handles negative tax according to Aplica_Dev_ISR.
            vDiasProyecta = gPARAMS02.DiasProyecta
            ' Example: DVIG 7, DIASC 0 and DAUS 1 give 6 days. DIASC is counted here, where p_45A
            ' counts DIASO instead.
            vDiasPeriodo = vCONCEPTOs("DVIG").Total + vCONCEPTOs("SEPD").Total + vCONCEPTOs("DPEND").Total + vCONCEPTOs("DVAC").total + vCONCEPTOs("DIASC").Total
            vDiasPeriodo = vDiasPeriodo - vCONCEPTOs("DAUS").Total
            vDiasPeriodoA = vMANUALES("DVIG").AcumuladoMensual + vMANUALES("SEPD").AcumuladoMensual + vMANUALES("DPEND").AcumuladoMensual + vMANUALES("DVAC").AcumuladoMensual + vMANUALES("DIASC").AcumuladoMensual
            vDiasPeriodoA = vDiasPeriodoA - vMANUALES("DAUS").AcumuladoMensual
            vDiasMesBaseTotal = vDiasPeriodo + vDiasPeriodoA

            Dim PercepcionesTotales As Double
            PercepcionesTotales = vCONCEPTOs("PGR1").Total + vCONCEPTOs("PSGR").Total
            'Calculo Impuesto
            'Cambio de impuesto proyectado por impuesto calculado sin proyectar
            If vCONCEPTOs("PGR1").Total + vCONCEPTOs("PSGR").Total > 0 Then 'NO APLICA EL IMPUESTO SI NO HAY PERCEPCIONES

                ' When PGR1 plus PSGR is not positive, the else branch zeroes IMP1, SUBS and CRED
                ' and no table is read.
                If vPERIODO.IsMesFin Then
                    ' At month end the real month-to-date amounts are taxed. Otherwise the amount
                    ' is averaged per day over the month's days so far (this period's plus the
                    ' month's earlier ones) and projected to DiasProyecta days; e.g. 7000 over 14
                    ' days so far in the month with 30.4 projected gives 15200. A period with zero
                    ' or fewer days gets a base of 0.
                    vBaseGravable = IIf(vDiasPeriodo > 0, vMANUALES("PGR1").AcumuladoMensual + vCONCEPTOs("PGR1").total + vMANUALES("PSGR").AcumuladoMensual + vCONCEPTOs("PSGR").total, 0)
                Else
                    vBaseGravable = IIf(vDiasPeriodo > 0, ((vMANUALES("PGR1").AcumuladoMensual + vCONCEPTOs("PGR1").total + vMANUALES("PSGR").AcumuladoMensual + vCONCEPTOs("PSGR").total) / vDiasMesBaseTotal) * vDiasProyecta, 0)
                End If

                ' A captured PGR1 replaces both its total and the base with the raw captured
                ' amount, with no projection even outside month end.
                If vCONCEPTOs("PGR1").Cap1 <> 0 Then
                    vCONCEPTOs("PGR1").Total = vCONCEPTOs("PGR1").Cap1
                    vBaseGravable = vCONCEPTOs("PGR1").Total
                ElseIf vCONCEPTOs("PGR1").Cap2 <> 0 Then
                    vCONCEPTOs("PGR1").Total = vCONCEPTOs("PGR1").Cap2
                    vBaseGravable = vCONCEPTOs("PGR1").Total
                ElseIf vCONCEPTOs("PGR1").Cap3 <> 0 Then
                    vCONCEPTOs("PGR1").Total = vCONCEPTOs("PGR1").Cap3
                    vBaseGravable = vCONCEPTOs("PGR1").Total
                End If
                Dim vTABLA_ISPT113 As CLS_TABLAS_IMPUESTOS
                ' All three lookups use the same base. Table 113 supplies LimiteInferior,
                ' CuotaFija and the Excedente percentage, and table 115 supplies the credit's
                ' CuotaFija.
                vTABLA_ISPT113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vBaseGravable)

                Dim vTABLA_ISPT114 As CLS_TABLAS_IMPUESTOS
                vTABLA_ISPT114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vBaseGravable)

                Dim vTABLA_ISPT115 As CLS_TABLAS_IMPUESTOS
                vTABLA_ISPT115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vBaseGravable)

                vLimiteInferior = vTABLA_ISPT113.LimiteInferior
                vCuotaFija = vTABLA_ISPT113.CuotaFija
                vFactorExecedente = vTABLA_ISPT113.Excedente / 100
                ' Example: base 15200, LimiteInferior 10000, Excedente 20 and CuotaFija 500 give
                ' (5200 * 0.2) + 500 = 1540.
                vImpuesto = ((vBaseGravable - vLimiteInferior) * vFactorExecedente) + vCuotaFija

                ' At month end the tax already accumulated this month is subtracted, which can
                ' leave a negative value. Otherwise the projected tax is scaled to the period's
                ' days; for example, 1540 / 30.4 * 7 is about 354.61.
                If vPERIODO.IsMesFin Then
                    vImpuesto = vImpuesto - vMANUALES("IMP1").AcumuladoMensual
                Else
                    vImpuesto = vImpuesto / vDiasProyecta * vDiasPeriodo
                End If
                vCONCEPTOs("IMP1").Total = vImpuesto
                ' A captured IMP1 replaces the computed tax, but only after the month-end
                ' subtraction has been done.
                If vCONCEPTOs("IMP1").Capturado Then
                    vCONCEPTOs("IMP1").Total = vCONCEPTOs("IMP1").Cap1
                End If
                vCONCEPTOs("SUBS").Total = 0

                ' At month end, credit already accumulated is subtracted first and the rest is
                ' prorated by period days over vPERIODO.Dias. Otherwise the credit is prorated
                ' over DiasProyecta. Example: CuotaFija 300, DiasProyecta 30.4 and 7 days give
                ' about 69.08.
                vCredito = vTABLA_ISPT115.CuotaFija
                If vPERIODO.IsMesFin Then
                    vCredito = vCredito - vMANUALES("CRED").AcumuladoMensual
                    vCredito = vCredito / vPERIODO.Dias * vDiasPeriodo
                Else
                    vCredito = vCredito / vDiasProyecta * vDiasPeriodo
                End If
                vCONCEPTOs("CRED").Total = vCredito
                If vCONCEPTOs("CRED").Capturado Then
                    vCONCEPTOs("CRED").Total = vCONCEPTOs("CRED").Cap1
                End If
            Else
                vCONCEPTOs("IMP1").Total = 0
                vCONCEPTOs("SUBS").Total = 0
                vCONCEPTOs("CRED").Total = 0
            End If
            ' -- cambio agosto 2021 


            Dim vISRABS800 As Double, vISR51 As Double
            ' A positive net goes to 51, and a negative net goes to 51A with its sign kept. An
            ' exact 0 leaves both 51 and 51A as they were.
            vISR51 = vCONCEPTOs("IMP1").Total - vCONCEPTOs("CRED").Total
            If vISR51 > 0 Then
                vCONCEPTOs("51").Total = vISR51
                vCONCEPTOs("51A").Total = 0
            ElseIf vISR51 < 0 Then
                vCONCEPTOs("51").Total = 0
                vCONCEPTOs("51A").Total = vISR51
            End If
            ' Month-end settlement, done only when PERC is positive. vFALTPROP counts the month's
            ' days, current plus accumulated, minus absences and the absolute value of incapacity
            ' days. Example: 30 days, 1 absence and 2 incapacity days give 27.
            If vPERIODO.IsMesFin And vCONCEPTOs("PERC").Total > 0 Then
                Dim vDiasMesBase As Integer, vDiasProporcionalesFalt As Double
                Dim vFALTPROP As Double
                vDiasMesBase = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
                vFALTPROP = 0

                vFALTPROP += vCONCEPTOs("DVIG").Total + vCONCEPTOs("SEPD").Total + vCONCEPTOs("DPEND").Total + vCONCEPTOs("DVAC").Total
                vFALTPROP = vFALTPROP - (vCONCEPTOs("DAUS").Total + IIf(vCONCEPTOs("DINCAP").Total < 0, vCONCEPTOs("DINCAP").Total * -1, vCONCEPTOs("DINCAP").Total))
                vFALTPROP += vMANUALES("DVIG").AcumuladoMensual + vMANUALES("SEPD").AcumuladoMensual + vMANUALES("DPEND").AcumuladoMensual + vMANUALES("DVAC").AcumuladoMensual
                vFALTPROP = vFALTPROP - (vMANUALES("DAUS").AcumuladoMensual + IIf(vMANUALES("DINCAP").AcumuladoMensual < 0, vMANUALES("DINCAP").AcumuladoMensual * -1, vMANUALES("DINCAP").AcumuladoMensual))


                ' With refunds enabled, a negative IMP1 becomes a positive 800. 51A is set to the
                ' credit prorated over calendar days. Example: CRED 300, a 30-day month and 27
                ' days give 51A = -270.
                If vTRABAJADOR.Aplica_Dev_ISR And vCONCEPTOs("IMP1").Total < 0 Then
                    vCONCEPTOs("800").Total = vCONCEPTOs("IMP1").Total * -1
                    vCONCEPTOs("51").Total = 0
                    vCONCEPTOs("51A").Total = vCONCEPTOs("CRED").Total / vDiasMesBase * vFALTPROP * -1
                    If vCONCEPTOs("PERC").Total <= 0 Then
                        vCONCEPTOs("IMP1").Total = 0
                        vCONCEPTOs("CRED").Total = 0
                        vCONCEPTOs("800").Total = 0
                    End If
                ElseIf Not vTRABAJADOR.Aplica_Dev_ISR And vCONCEPTOs("IMP1").Total < 0 Then ' VALIDACION 800 AL 51 
                    'Se ponen IMP1, CRED, 51 y 51A en 0 si esta configurado para no regresar el ISR ya que solo se estaria calculando
                    vCONCEPTOs("IMP1").Total = 0
                    vCONCEPTOs("CRED").Total = 0
                    vCONCEPTOs("51").Total = 0
                    vCONCEPTOs("51A").Total = 0
                End If
            End If

            ' Captured 51 and 51A are applied last, so they override everything above. If both are
            ' captured, 51A is checked second and wins, and 51 ends at 0.
            If vCONCEPTOs("51").Capturado Then
                vCONCEPTOs("51").Total = vCONCEPTOs("51").Cap1
                vCONCEPTOs("51A").Total = 0
            End If
            If vCONCEPTOs("51A").Capturado Then
                vCONCEPTOs("51").Total = 0
                vCONCEPTOs("51A").Total = vCONCEPTOs("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'Terminado
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim vTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            'Salario diario grabable
            'Factores de impuesto ( Tabla 555 )
            vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim vLimiteInferior As Double, vCuotaFija As Double, vFactorExecedente As Double
            Dim vBaseGravable As Double, vExcedente As Double, vImpuesto As Double, vSubsidio As Double, vCredito As Double
            Dim vISR As CLS_TABLAS_IMPUESTOS
            Dim vSecuencias As Integer

            ' d_51_ISPT_Proyecta projects this period's PGR1 over the periods left in the month,
            ' computes the month's tax and credit net of what is already accumulated, and spreads
            ' the remainder evenly over the remaining periods. Example: SecuenciasMes 4 and
            ' SecuenciaActual 2 give 3. A result of 0 or less becomes 1 so the divisions below
            ' stay valid.
            vSecuencias = vPERIODO.SecuenciasMes - vPERIODO.SecuenciaActual + 1
            If vSecuencias <= 0 Then
                vSecuencias = 1
            End If

            'BASE GRAVABLE
            If vCONCEPTOS("PGR1").Capturado Then
                ' When captured, Cap1 is the base as-is. Otherwise the base is PGR1 times the
                ' remaining periods plus the month's accumulated PGR1; for example, 5000 * 3 +
                ' 5000 = 20000.
                vCONCEPTOS("PGR1").Total = vCONCEPTOS("PGR1").Cap1
                vBaseGravable = vCONCEPTOS("PGR1").Total
            Else
                vBaseGravable = vCONCEPTOS("PGR1").Total * vSecuencias + vMANUALES("PGR1").AcumuladoMensual
            End If
            'Bases gravables para los impuestos
            If vCONCEPTOS("PGR1").Total > 0 Then

                ' Only PGR1 is tested here, not PSGR. When it is not positive, IMP1, CRED and SUBS
                ' are zeroed instead.
                Dim vTABLA_ISPT113 As CLS_TABLAS_IMPUESTOS
                vTABLA_ISPT113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vBaseGravable)

                Dim vTABLA_ISPT114 As CLS_TABLAS_IMPUESTOS
                vTABLA_ISPT114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vBaseGravable)

                Dim vTABLA_ISPT115 As CLS_TABLAS_IMPUESTOS
                vTABLA_ISPT115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vBaseGravable)

                'IMPUESTO ISPT 113
                If vCONCEPTOS("IMP1").Capturado Then
                    vCONCEPTOS("IMP1").Total = vCONCEPTOS("IMP1").Cap1
                Else
                    vLimiteInferior = vTABLA_ISPT113.LimiteInferior
                    vCuotaFija = vTABLA_ISPT113.CuotaFija
                    vFactorExecedente = vTABLA_ISPT113.Excedente / 100
                    vImpuesto = ((vBaseGravable - vLimiteInferior) * vFactorExecedente) + vCuotaFija
                    ' Subtracting the tax already accumulated this month leaves the part still due
                    ' for the rest of the month.
                    vCONCEPTOS("IMP1").Total = vImpuesto - vMANUALES("IMP1").AcumuladoMensual
                End If

                'CREDITO ISPT 115
                If vCONCEPTOS("CRED").Capturado Then
                    vCONCEPTOS("CRED").Total = vCONCEPTOS("CRED").Cap1
                Else
                    vCredito = vTABLA_ISPT115.CuotaFija
                    ' Credit already applied this month is subtracted in the same way.
                    vCONCEPTOS("CRED").Total = vCredito - vMANUALES("CRED").AcumuladoMensual
                End If

                ' Even captured IMP1 and CRED values are divided here. Example: 900 still due over
                ' 3 periods gives 300 for this one.
                vCONCEPTOS("IMP1").Total = vCONCEPTOS("IMP1").Total / vSecuencias
                vCONCEPTOS("CRED").Total = vCONCEPTOS("CRED").Total / vSecuencias
            Else
                vCONCEPTOS("IMP1").Total = 0
                vCONCEPTOS("CRED").Total = 0
                vCONCEPTOS("SUBS").Total = 0
            End If

            Dim vISR51 As Double
            ' Same split as in d_51_ISPT_: positive to 51, negative to 51A, and an exact 0 leaves
            ' both unchanged.
            vISR51 = vCONCEPTOS("IMP1").Total - vCONCEPTOS("CRED").Total

            If vISR51 > 0 Then
                vCONCEPTOS("51").Total = vISR51
                vCONCEPTOS("51A").Total = 0
            ElseIf vISR51 < 0 Then
                vCONCEPTOS("51").Total = 0
                vCONCEPTOS("51A").Total = vISR51
            End If

            ' A captured 51 or 51A uses its first nonzero Cap; if all three are zero, the computed
            ' value stays. 51A is checked last, so it wins when both are captured.
            If vCONCEPTOS("51").Capturado Then
                If vCONCEPTOS("51").Cap1 <> 0 Then
                    vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap1
                ElseIf vCONCEPTOS("51").Cap2 <> 0 Then
                    vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap2
                ElseIf vCONCEPTOS("51").Cap3 <> 0 Then
                    vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap3
                End If
                vCONCEPTOS("51A").Total = 0
            End If
            If vCONCEPTOS("51A").Capturado Then
                If vCONCEPTOS("51A").Cap1 <> 0 Then
                    vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap1
                ElseIf vCONCEPTOS("51A").Cap2 <> 0 Then
                    vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap2
                ElseIf vCONCEPTOS("51A").Cap3 <> 0 Then
                    vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap3
                End If
                vCONCEPTOS("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
 
End Class
