' Computes individual payroll concepts for one worker and period, writing the results into a
' shared collection of concepts keyed by code instead of returning them. Each function reads the
' concept's captured values (Capturado, Cap1 to Cap3), other concepts' totals and month-to-date
' figures from a second collection (AcumuladoMensual), then sets Total, Exento and Gravado.
' Several perception functions add their taxable part to the accumulator concepts PGR1 and PSGR,
' and d_51_ISPT_ reads those accumulators, so the perceptions must be run on the same collection
' before the tax step. Each function catches its own exceptions and shows them in a message box,
' leaving any concepts written before the failure as they are.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Imports LORVAVEX.ESPIRIT.DATOS

Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO

#Region "Nomina Ordinaria"

    ''' <summary>
    ''' Consolidates wage-like items into 44Z. When 44Z is captured, the first nonzero of Cap1, Cap2
    ''' and Cap3 becomes the total. Otherwise the totals of 44, 44A and 28 are summed, for example
    ''' 1000 + 200 + 50 = 1250. In both cases the three source totals are then zeroed, so their
    ''' amount appears only under 44Z, and a second call on the uncaptured path would yield 0.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'ASIMILABLES DE SALARIO
        Try
            With mCONCEPTOS
                ' If 44Z is captured but all three capture fields are zero, its Total keeps
                ' whatever value it already had.
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    Dim mTOTALASI As Double = .Item("44").Total + .Item("44A").Total + .Item("28").Total

                    .Item("44Z").Total = mTOTALASI
                End If

                ' The sources are cleared even when 44Z came from a capture, so a captured 44Z
                ' replaces those amounts instead of adding to them.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' Exento and Gravado are both zeroed here, so this function sets no tax split for
                ' 44Z.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes food vouchers (45) for the month and splits them into an exempt part and a taxable
    ''' part. The exempt room is 30 daily units less what EX49 already exempted this month. The
    ''' exempt amount is copied to 49 and EX49, and the taxable remainder is added to PSGR.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ValesDespensaDia As Double
        Dim FactorUMA As Double

        Dim DiasValeMes As Double
        Dim CantidadVales As Double
        Dim Exento As Double
        Dim ValesDespensaMes As Double
        Dim ExentoUMA As Double
        Dim ExentoAnual As Double
        Dim Gravado As Double
        Dim MinimoDiariosVales As Integer

        Dim TrabajadorDias As Double
        Dim TrabajadorDiasVal As Double
        Dim FactorDiasMensuales As Integer
        Dim TopeMensual As Double

        'Consulta Parametros Globales
        Dim cPer As CLS_PERIODO = mPERIODO
        Dim cTra As CLS_TRABAJADORc = mTRABAJADOR
        Dim cCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim cMan As CLS_COLLECTION_CONCEPTOS = mANUALES

        Try
            ' The daily unit is the UMA when the concept's AplicaUma text is "SI", and the Mexico
            ' City minimum wage otherwise. Both the monthly cap and the non-override path below
            ' use it.
            ValesDespensaDia = IIf(cCon("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The exemption unit is chosen separately, by the boolean Exento_UMA flag, so the cap
            ' and the exemption can use different daily units.
            ExentoUMA = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Caps the monthly voucher amount. For example, a daily unit of 100 with 0 DPEND gives
            ' 100 * (15 + 0) = 1500.
            TopeMensual = ValesDespensaDia * (15 + cCon("DPEND").Total)

            ExentoAnual = ExentoUMA * 30
            ExentoAnual -= cMan("EX49").AcumuladoMensual

            ExentoAnual = IIf(ExentoAnual <= 0, 0, ExentoAnual)

            ' A captured Cap1 is taken as the monthly amount as it stands, without the TopeMensual
            ' cap. Only the exemption limit applies to it.
            If cCon("45").Capturado Then
                ValesDespensaMes = cCon("45").Cap1

                If ValesDespensaMes > ExentoAnual Then
                    Exento = ExentoAnual
                Else
                    Exento = ValesDespensaMes
                End If
            Else
                Dim DiasValesMensual As Double
                ' Voucher days are the worked, vacation, 7th-day and DPEND days.
                DiasValesMensual = cCon("DVIG").Total + cCon("DVAC").Total + cCon("SEPD").Total + cCon("DPEND").Total
                ' Subtracting (DAUS - DIASO) removes absences and adds DIASO back.
                DiasValesMensual -= cCon("DAUS").Total - cCon("DIASO").Total

                ' A worker-specific monthly value takes precedence over the global rates. It is
                ' prorated per day by the calendar days of the period's month (Vales_Mes 0) or by
                ' 30 (Vales_Mes 1).
                If cTra.Vales_Valor <> 0 Then
                    If cTra.Vales_Mes = 0 Then
                        FactorDiasMensuales = Date.DaysInMonth(Year(cPer.FechaInicial), Month(cPer.FechaInicial))
                    End If
                    If cTra.Vales_Mes = 1 Then
                        FactorDiasMensuales = 30
                    End If

                    Dim ValesCapturaTrabajador As Double
                    ValesCapturaTrabajador = cTra.Vales_Valor
                    ValesDespensaMes = ValesCapturaTrabajador / FactorDiasMensuales * DiasValesMensual
                Else
                    ' Without a worker value, category "S" uses the ValesDespensaSc rate over
                    ' calendar days and any other category uses ValesDespensaCc over 30 days. This
                    ' overwrites the daily unit chosen above, although TopeMensual was already
                    ' fixed with the earlier value.
                    If cTra.CategoriaFactor.Trim = "S" Then
                        ValesDespensaDia = gPARAMS02.ValesDespensaSc
                        FactorDiasMensuales = Date.DaysInMonth(Year(cPer.FechaInicial), Month(cPer.FechaInicial))
                    Else
                        ValesDespensaDia = gPARAMS02.ValesDespensaCc
                        FactorDiasMensuales = 30
                    End If

                    ' For example, a rate of 3000 over 30 days with 15 voucher days gives 3000 /
                    ' 30 * 15 = 1500.
                    ValesDespensaMes = ValesDespensaDia / FactorDiasMensuales * DiasValesMensual
                End If

                If ValesDespensaMes > TopeMensual Then ValesDespensaMes = TopeMensual

                If ValesDespensaMes > ExentoAnual Then 'PARA COBRAR EXENTO SI EXCEDE AL ANUAL

                    Exento = ExentoAnual

                Else
                    Exento = ValesDespensaMes

                End If

            End If

            ' Nothing is written when the amount is zero or negative, so earlier totals of 45, 49
            ' and EX49 survive in that case.
            If ValesDespensaMes > 0 Then

                cCon("45").Total = ValesDespensaMes
                cCon("45").Exento = Exento
                cCon("49").Total = Exento
                cCon("EX49").Total = Exento

                ' Only the taxable excess of the vouchers (total minus exempt) is accumulated into
                ' PSGR for the tax calculation.
                cCon("PSGR").Total += cCon("45").Total - cCon("45").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & cTra.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement (45A). It always starts from 0, so any worker who matches
    ''' none of the company and category cases ends with 0. The whole amount is taxable.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim CTRA As CLS_TRABAJADORc
                Dim CMAN As CLS_COLLECTION_CONCEPTOS
                Dim CPER As CLS_PERIODO

                CTRA = mTRABAJADOR
                CMAN = mANUALES
                CPER = mPERIODO

                .Item("45A").Total = 0

                CTRA.LoadKardexBasico()

                Dim mFactorMes As Integer
                ' Calendar days of the period's month, used as the proration divisor for non-"C"
                ' categories.
                mFactorMes = Date.DaysInMonth(Year(CPER.FechaInicial), Month(CPER.FechaInicial))

                Dim mDiasVales, mDiasValesAM, mDiasValesTotal As Double
                ' Period voucher days are the worked, vacation, 7th-day and DPEND days, minus
                ' DAUS, plus DIASO. The same formula is applied to the month-to-date figures
                ' below.
                mDiasVales = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDiasVales = mDiasVales - .Item("DAUS").Total
                mDiasVales = mDiasVales + .Item("DIASO").Total

                mDiasValesAM = CMAN.Item("DVIG").AcumuladoMensual + CMAN.Item("DVAC").AcumuladoMensual + CMAN.Item("SEPD").AcumuladoMensual + CMAN.Item("DPEND").AcumuladoMensual
                mDiasValesAM = mDiasValesAM - CMAN.Item("DAUS").AcumuladoMensual
                mDiasValesAM = mDiasValesAM + CMAN.Item("DIASO").AcumuladoMensual
                mDiasValesTotal = mDiasVales + mDiasValesAM


                Dim mValeDiario As Double
                mValeDiario = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mTopeMensual As Double
                mTopeMensual = mValeDiario * mDiasVales

                ' A captured Cap1 is a monthly amount prorated by voucher days: over 30 days for
                ' category "C" and over the calendar month otherwise. For example, 900 / 30 * 15 =
                ' 450. Company 006 prorates only category "S"; other 006 categories keep 0 on this
                ' path.
                If .Item("45A").Capturado = True Then
                    If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "004" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = ((.Item("45A").Cap1) / 30) * mDiasVales
                        Else
                            .Item("45A").Total = ((.Item("45A").Cap1) / mFactorMes) * mDiasVales
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = ((.Item("45A").Cap1) / 30) * mDiasVales
                        Else
                            .Item("45A").Total = ((.Item("45A").Cap1) / mFactorMes) * mDiasVales
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = ((.Item("45A").Cap1) / 30) * mDiasVales
                        Else
                            .Item("45A").Total = ((.Item("45A").Cap1) / mFactorMes) * mDiasVales
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = ((.Item("45A").Cap1) / 30) * mDiasVales
                        Else
                            .Item("45A").Total = ((.Item("45A").Cap1) / mFactorMes) * mDiasVales
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = ((.Item("45A").Cap1) / mFactorMes) * mDiasVales
                        End If
                    End If
                Else
                    ' When nothing is captured, only company 006 category "C" gets an amount: 10
                    ' percent of the daily salary per voucher day, capped at the daily unit times
                    ' the days. For example, a salary of 500 over 15 days gives 750, and a cap of
                    ' 100 * 15 = 1500 leaves it at 750.
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then

                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            mValeDiario = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mTopeMensual = mValeDiario * mDiasVales
                            .Item("45A").Total = (mTRABAJADOR.SueldoDiario * 0.1) * mDiasVales
                            If .Item("45A").Total > mTopeMensual Then .Item("45A").Total = mTopeMensual
                        End If

                    End If
                End If

                ' Exento is forced to 0, so Gravado always equals Total. Unlike 45, this concept
                ' adds nothing to PGR1 or PSGR here.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the disability subsidy (46) when the global Subsidio_Incap setting is not 0. A
    ''' setting of 0 exits before anything is written. A setting of 1 makes the amount fully taxable
    ''' and 2 makes it fully exempt. Any other value leaves the tax split untouched.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCon As CLS_COLLECTION_CONCEPTOS
            Dim cTra As CLS_TRABAJADORc

            cCon = mCONCEPTOS
            cTra = mTRABAJADOR

            'REVISA SI APLICA EL SUBSIDIO PARA EL PAGO
            If gPARAMS02.Subsidio_Incap = 0 Then
                Exit Function

            End If

            ' The first nonzero capture decides the formula: Cap1 days at 40 percent of the daily
            ' salary (400 * 0.4 * 3 = 480), Cap2 days at the full daily salary, or Cap3 taken as a
            ' fixed amount.
            If cCon("46").Cap1 <> 0 Then
                cCon("46").Total = cTra.SueldoDiario * 0.4 * cCon("46").Cap1
            ElseIf cCon("46").Cap2 <> 0 Then
                cCon("46").Total = cTra.SueldoDiario * cCon("46").Cap2
            ElseIf cCon("46").Cap3 <> 0 Then
                cCon("46").Total = cCon("46").Cap3
            End If

            If gPARAMS02.Subsidio_Incap = 1 Then 'SI SE DESEA CARGAR A GRAVADO
                cCon("46").Exento = 0
                cCon("46").Gravado = cCon("46").Total
            End If

            If gPARAMS02.Subsidio_Incap = 2 Then 'SI SE DESEA CARGAR A EXENTO
                cCon("46").Exento = cCon("46").Total
                cCon("46").Gravado = 0
            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Net salary adjustment (50): the first nonzero of Cap1, Cap2 or Cap3 becomes the total, which
    ''' is fully taxable and added to PGR1. With all three at zero the existing Total is kept and is
    ''' still added to PGR1, so calling this twice on the same collection adds it twice.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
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
    ''' Housing-fund reimbursement (56B) follows the same pattern as 50: first nonzero capture,
    ''' fully taxable, added to PGR1 on each call.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Copies the captured Cap1 into the 890Z adjustment. When 890Z is not captured its Total is
    ''' left unchanged.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTra As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCon("890Z").Capturado Then
                cCon("890Z").Total = cCon("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Devolucion Nomina"

    ''' <summary>
    ''' Deduction-side counterpart of 890Z. A captured Cap1 becomes the total of 590Z, and otherwise
    ''' the Total is untouched.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTra As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCon("590Z").Capturado Then
                cCon("590Z").Total = cCon("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes withholding 51B on 08A, 31 and 31A, using the proportional method for concepts
    ''' marked Reglamento 86. The monthly share of each concept is total / 365 * 30.4, and tax is
    ''' computed on salary plus that share. The extra tax divided by the share gives an effective
    ''' rate, which is applied to the concept's whole amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ac113 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ad113 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ae113 As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try

            With mCONCEPTOS

                Dim periodoDias As Integer
                periodoDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim baseSeguridadSocial As Double

                ' The reference monthly salary is always 30 daily salaries, regardless of the
                ' period's actual days.
                baseSeguridadSocial = mTRABAJADOR.SueldoDiario * 30

                Dim mISPT As Double = 0
                Dim mISPT_Prestacion As Double = 0

                'PARA COMPROBAR EL CALCULO ORIGINAL

                ac113.CalculoReglamento113SinSubsEmp_(baseSeguridadSocial)
                'FIN

                '31.51B REGLAMENTO 86, PTU y 86_32
                If .Item("51B").Capturado = True Then 'SI ES CAPTURA DIRECTA
                    ' A direct capture of 51B replaces the whole proportional calculation.
                    .Item("51B").Total = .Item("51B").Cap1

                Else 'SI NO ES CAPTURA DIRECTAMENTE
                    'SOLO 86, PTU y 86_32

                    'PARA PRESTACION 08A
                    If .Item("08A").Reglamento = 86 Then 'PTU y Reglamento 86
                        Dim totalPrestacion As Double
                        totalPrestacion = .Item("08A").Total

                        Dim diarioPrestacion As Double
                        ' For example, a benefit of 3650 gives 3650 / 365 * 30.4 = 304 added to
                        ' the monthly salary.
                        diarioPrestacion = totalPrestacion / 365 * 30.4

                        Dim nuevosueldo As Double
                        nuevosueldo = baseSeguridadSocial + diarioPrestacion

                        'CALCULA EL ISPT DEL NUEVO SALARIO OBTENIDO CALCULADO POR LA SUMATORIA DE LA PRESTACION
                        ad113.CalculoReglamento113SinSubsEmp_(nuevosueldo)
                        'FIN

                        Dim impuestoObtenidoPrestacion As Double
                        ' Extra tax caused by the share: the tax on salary plus share (ad113)
                        ' minus the tax on salary alone (ac113). The same ad113 object is
                        ' recalculated before each read in the three blocks.
                        impuestoObtenidoPrestacion = ad113.ISPT - ac113.ISPT

                        Dim nuevoImpuestoDiario As Double

                        If diarioPrestacion <> 0 Then
                            ' Effective rate on the share. For example, extra tax 30.4 / share 304
                            ' = 0.1, applied to 3650 gives 365 of tax. The zero check avoids
                            ' dividing by a zero share.
                            nuevoImpuestoDiario = (impuestoObtenidoPrestacion) / (diarioPrestacion)
                            mISPT_Prestacion = totalPrestacion * nuevoImpuestoDiario
                        Else
                            mISPT_Prestacion = 0.0
                        End If
                    Else

                        mISPT_Prestacion = 0.0

                    End If
                    '-----------------------------------

                    'PARA PRESTACION 31 PTU
                    If .Item("31").Reglamento = 86 Then 'PTU y Reglamento 86
                        Dim totalPrestacion As Double
                        ' For 31 only the taxable part counts, because its EX31 exempt total is
                        ' subtracted first.
                        totalPrestacion = .Item("31").Total - .Item("EX31").Total

                        Dim diarioPrestacion As Double
                        diarioPrestacion = totalPrestacion / 365 * 30.4

                        Dim nuevosueldo As Double
                        nuevosueldo = baseSeguridadSocial + diarioPrestacion

                        'CALCULA EL ISPT DEL NUEVO SALARIO OBTENIDO CALCULADO POR LA SUMATORIA DE LA PRESTACION
                        ad113.CalculoReglamento113SinSubsEmp_(nuevosueldo)
                        'FIN

                        Dim impuestoObtenidoPrestacion As Double
                        impuestoObtenidoPrestacion = ad113.ISPT - ac113.ISPT

                        Dim nuevoImpuestoDiario As Double

                        If diarioPrestacion <> 0 Then
                            nuevoImpuestoDiario = (impuestoObtenidoPrestacion) / (diarioPrestacion)
                            mISPT += totalPrestacion * nuevoImpuestoDiario
                        Else
                            mISPT += 0.0
                        End If
                    Else
                        mISPT += 0.0
                    End If
                    '-----------------------------------

                    'PARA PRESTACION 31A PTU
                    If .Item("31A").Reglamento = 86 Then 'PTU y Reglamento 86
                        Dim totalPrestacion As Double
                        totalPrestacion = .Item("31A").Total

                        Dim diarioPrestacion As Double
                        diarioPrestacion = totalPrestacion / 365 * 30.4

                        Dim nuevosueldo As Double
                        nuevosueldo = baseSeguridadSocial + diarioPrestacion

                        'CALCULA EL ISPT DEL NUEVO SALARIO OBTENIDO CALCULADO POR LA SUMATORIA DE LA PRESTACION
                        ad113.CalculoReglamento113SinSubsEmp_(nuevosueldo)
                        'FIN

                        Dim impuestoObtenidoPrestacion As Double
                        impuestoObtenidoPrestacion = ad113.ISPT - ac113.ISPT

                        Dim nuevoImpuestoDiario As Double

                        If diarioPrestacion <> 0 Then
                            nuevoImpuestoDiario = (impuestoObtenidoPrestacion) / (diarioPrestacion)
                            mISPT += totalPrestacion * nuevoImpuestoDiario
                        Else
                            mISPT += 0.0
                        End If
                    Else
                        mISPT += 0.0
                    End If
                    '-----------------------------------

                    .Item("51B").Total = mISPT + mISPT_Prestacion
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
    ''' Overridable entry point that hands the whole ISR calculation to CalculaISRNominaSegunTabla
    ''' and only reports its exceptions.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes monthly ISR and employment credit for the period. The results go to IMP1 and CRED,
    ''' with their difference in 51 (to withhold) or 51A (to pay). At month end the calculation uses
    ''' the real month-to-date base and subtracts amounts already taken; on other periods it
    ''' projects to a month and scales back by the period's days.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTra As CLS_TRABAJADORc
            Dim cCon As CLS_COLLECTION_CONCEPTOS
            Dim cPer As CLS_PERIODO
            Dim cMan As CLS_COLLECTION_CONCEPTOS

            cTra = mTRABAJADOR
            cCon = mCONCEPTOS
            cPer = mPERIODO
            cMan = mANUALES

            Dim mDias As Double
            Dim mImpuesto As Double
            Dim mLimiteInferior As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mSubsidio As Double

            Dim pData As DataTable

            ' DiasProyecta is the number of days a month is projected to, used both to annualize
            ' the base and to bring tax and credit back to period days.
            Dim FactorIMSSReal As Double = gPARAMS02.DiasProyecta

            Dim mBaseGravada As Double
            Dim mCredito As Double
            Dim mDiasT As Double
            Dim mDiasA As Double
            Dim mDiasAcumulado As Double

            ' Tax days for the period are the worked, 7th-day, DPEND, vacation and DIASC days,
            ' minus absences. mDiasA is the same sum over the month-to-date figures.
            mDiasT = cCon("DVIG").Total + cCon("SEPD").Total + cCon("DPEND").Total + cCon("DVAC").Total + cCon("DIASC").Total
            mDiasT = mDiasT - cCon("DAUS").Total

            ' <- CORREGIDA AQUI 180224 - AGOSTO 
            mDiasA = cMan("DVIG").AcumuladoMensual + cMan("SEPD").AcumuladoMensual + cMan("DPEND").AcumuladoMensual + cMan("DVAC").AcumuladoMensual + cMan("DIASC").AcumuladoMensual
            mDiasA = mDiasA - cMan("DAUS").AcumuladoMensual

            mDiasAcumulado = mDiasT + mDiasA

            ' The tax and credit are computed only when the period itself has taxable perceptions.
            ' Otherwise IMP1, SUBS and CRED are zeroed in the else branch.
            If (cCon("PGR1").Total + cCon("PSGR").Total) > 0 Then
                If cPer.IsMesFin = True Then
                    ' At month end the base is the full month-to-date taxable income plus this
                    ' period's, with no projection. It is 0 when the period has no tax days.
                    mBaseGravada = IIf(mDiasT > 0, cMan("PGR1").AcumuladoMensual + cCon("PGR1").Total + cMan("PSGR").AcumuladoMensual + cCon("PSGR").Total, 0)
                Else
                    ' Outside month end the month-to-date taxable base is projected to a monthly
                    ' figure over the month-to-date days. For example, 6000 earned over 15 days
                    ' with DiasProyecta 30.4 gives 6000 / 15 * 30.4 = 12160. When the period has
                    ' no days the base is 0.
                    mBaseGravada = IIf(mDiasT > 0 And mDiasAcumulado > 0, ((cMan("PGR1").AcumuladoMensual + cCon("PGR1").Total + cMan("PSGR").AcumuladoMensual + cCon("PSGR").Total) / mDiasAcumulado) * FactorIMSSReal, 0)
                End If

                ' A nonzero capture on PGR1 replaces both the accumulator and the base outright.
                ' This applies only once the check above has passed.
                If cCon("PGR1").Cap1 <> 0 Then
                    cCon("PGR1").Total = cCon("PGR1").Cap1
                    mBaseGravada = cCon("PGR1").Total
                ElseIf cCon("PGR1").Cap2 <> 0 Then
                    cCon("PGR1").Total = cCon("PGR1").Cap2
                    mBaseGravada = cCon("PGR1").Total
                ElseIf cCon("PGR1").Cap3 <> 0 Then
                    cCon("PGR1").Total = cCon("PGR1").Cap3
                    mBaseGravada = cCon("PGR1").Total
                End If

                Dim clTab113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravada)
                Dim clTab114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravada)
                Dim clTab115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravada)

                ' Excedente is stored as a percentage and divided by 100. For example, base 12160,
                ' lower limit 10000, rate 20 and fixed fee 1000 give 2160 * 0.2 + 1000 = 1432.
                mLimiteInferior = clTab113.LimiteInferior
                mCuotaFija = clTab113.CuotaFija
                mExcedente = clTab113.Excedente / 100

                'Datos Impuesto
                mImpuesto = (mBaseGravada - mLimiteInferior) * mExcedente + mCuotaFija
                ' At month end the tax already charged this month is subtracted. Otherwise the
                ' projected monthly tax is scaled to period days, for example 1432 / 30.4 * 15 =
                ' 706.58.
                If cPer.IsMesFin Then
                    mImpuesto -= cMan("IMP1").AcumuladoMensual
                Else
                    mImpuesto = mImpuesto / FactorIMSSReal * mDiasT
                End If

                cCon("IMP1").Total = mImpuesto
                ' A captured IMP1 overrides the computed tax, and that override is what the
                ' difference below uses.
                If cCon("IMP1").Capturado = True Then
                    cCon("IMP1").Total = cCon("IMP1").Cap1
                End If

                'Datos Subsidio------------------------------------------------------------
                cCon("SUBS").Total = 0

                'Datos Credito
                mCredito = clTab115.CuotaFija

                ' The credit is the fixed amount of table 115 for the base. At month end the
                ' accumulated credit is removed and the rest is prorated by tax days over the
                ' period's Dias. Otherwise it is scaled like the tax.
                If cPer.IsMesFin Then
                    mCredito -= cMan("CRED").AcumuladoMensual
                    mCredito = (mCredito / cPer.Dias) * mDiasT
                Else
                    mCredito = mCredito / FactorIMSSReal * mDiasT
                End If

                cCon("CRED").Total = mCredito
                If cCon("CRED").Capturado = True Then
                    cCon("CRED").Total = cCon("CRED").Cap1
                End If

            Else
                cCon("IMP1").Total = 0
                cCon("SUBS").Total = 0
                cCon("CRED").Total = 0
            End If

            'DIFERENCIA ISR/CREDITO.
            Dim DifeReal As Double = cCon("IMP1").Total - cCon("CRED").Total

            ' A positive difference is tax to withhold (51). A negative one is credit to pay,
            ' kept negative in 51A. An exact zero falls into the else branch and sets both
            ' concepts to zero.
            If DifeReal > 0 Then
                cCon("51").Total = DifeReal
                cCon("51A").Total = 0
            Else
                cCon("51").Total = 0
                cCon("51A").Total = DifeReal
            End If


            ' Month-end adjustment when the period has perceptions and the computed tax is
            ' negative. The real contribution days subtract absences and the absolute value of
            ' DINCAP, whatever its sign.
            If cPer.IsMesFin And cCon("PERC").Total > 0 Then
                Dim DiasMesIMSS As Integer
                DiasMesIMSS = Date.DaysInMonth(Year(cPer.FechaInicial), Month(cPer.FechaInicial))
                Dim mDiasIMMSReal As Double = 0.0


                mDiasIMMSReal += cCon("DVIG").Total + cCon("SEPD").Total + cCon("DPEND").Total + cCon("DVAC").Total
                mDiasIMMSReal -= cCon("DAUS").Total + IIf(cCon("DINCAP").Total < 0, cCon("DINCAP").Total * -1, cCon("DINCAP").Total)
                mDiasIMMSReal += cMan("DVIG").AcumuladoMensual + cMan("SEPD").AcumuladoMensual + cMan("DPEND").AcumuladoMensual + cMan("DVAC").AcumuladoMensual
                mDiasIMMSReal -= cMan("DAUS").AcumuladoMensual + IIf(cMan("DINCAP").AcumuladoMensual < 0, cMan("DINCAP").AcumuladoMensual * -1, cMan("DINCAP").AcumuladoMensual)


                ' With the refund option, the negative tax is returned through 800, and 51A
                ' becomes the credit prorated by real days over calendar days, kept negative.
                If cTra.Aplica_Dev_ISR And cCon("IMP1").Total < 0 Then

                    cCon("800").Total = cCon("IMP1").Total * -1
                    cCon("51").Total = 0
                    cCon("51A").Total = ((cCon("CRED").Total / DiasMesIMSS) * mDiasIMMSReal) * -1

                    If cCon("PERC").Total <= 0 Then
                        cCon("IMP1").Total = 0
                        cCon("CRED").Total = 0
                        cCon("800").Total = 0
                    End If

                ElseIf cTra.Aplica_Dev_ISR = False And cCon("IMP1").Total < 0 Then

                    cCon("IMP1").Total = 0
                    cCon("CRED").Total = 0
                    cCon("51").Total = 0
                    cCon("51A").Total = 0

                End If


            End If

            ' Captured 51 and 51A override everything above and clear each other. 51A is checked
            ' last, so when both are captured 51 ends at 0 and 51A holds its Cap1.
            If cCon("51").Capturado = True Then
                cCon("51").Total = cCon("51").Cap1
                cCon("51A").Total = 0
            End If

            If cCon("51A").Capturado = True Then
                cCon("51").Total = 0
                cCon("51A").Total = cCon("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

End Class
