' Works out payroll concepts held in a shared concept collection, each keyed by a code string.
' Most methods take a captured amount from Cap1, Cap2 or Cap3, or derive one from other concepts,
' balances, global parameters or the advance-disability table, then write Total, Exento and
' Gravado back onto the same concept objects. Several methods add into running accumulators (PGR1,
' PSGR, EX46, EX49) with +=, so each should run once per calculation. Some read totals that others
' produce: 44 and 44A feed 44Z, 46A fills 46B to 46D, and 43 reads 54 and 71. Any exception is
' shown in a message box, and fields not yet written keep their earlier values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 43 from the first nonzero capture and counts all of it as taxed. Concept 43 is
    ''' also written by p_43_LiquidacionFondoAhorroTrabajador, so whichever runs last decides its
    ''' Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_43_ValesGasolina_

        Try
            With mCONCEPTOS
                ' The captures are checked in order and the first nonzero one wins. For example,
                ' Cap1 = 0 and Cap2 = 500 gives Total 500 even if Cap3 is set. If all three are
                ' zero, Total keeps whatever value it already had.
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                ' PGR1 receives the full Total before any exempt part is set. Because Exento is
                ' then forced to zero, the whole amount is also the taxed part on the next line.
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            ' The function returns no value of its own. On error, the fields written so far stay
            ' as they are.
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 44 either from a capture or, when nothing was captured, from the saldo stored
    ''' under 54 in the balance collection. Its Exento and Gravado are both set to zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_44_DevolucionFondoAhorroTrabajador
        Try
            With mANUALES
                With mCONCEPTOS.Item("44")
                    ' When the concept is flagged as captured but all three captures are zero,
                    ' Total is set to zero here rather than left unchanged.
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
                        ' If there is no saldo for 54, Total is left as it was. The Nothing check
                        ' stops a missing balance from raising an error.
                        If Not mSALDOS.Item("54") Is Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                        End If
                    End If
                    ' Neither part is counted as exempt or taxed. p_44Z_LIQFAEMPTRAB_ later folds
                    ' this Total into 44Z and resets it to zero.
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as concept 44, but uses the saldo stored under 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_44A_DevolucionFondoAhorroEmpresa
        Try
            With mANUALES
                With mCONCEPTOS.Item("44A")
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
                        ' A missing 54A balance leaves Total unchanged.
                        If Not mSALDOS.Item("54A") Is Nothing Then
                            .Total = mSALDOS.Item("54A").Saldo
                        End If
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 43, the same key that p_43_ValesGasolina_ uses. Only Total is set here;
    ''' Exento and Gravado are not touched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_43_LiquidacionFondoAhorroTrabajador
        Try
            With mCONCEPTOS.Item("43")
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
                    ' Only the 71 total is halved. For example, an annual accumulation of 1000 on
                    ' 54 and a 71 total of 300 give 1000 - 150 = 850. Both 54 and 71 must already
                    ' hold their values when this runs.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 43A uses the same formula as 43 on the company's accumulation 54A instead of the worker's
    ''' 54.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_43A_LiquidacionFondoAhorroEmpresa
        Try
            With mCONCEPTOS.Item("43A")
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
                    ' This uses the same precedence as concept 43: only the 71 total is halved
                    ' before it is subtracted from the yearly accumulation of 54A.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Merges concepts 44, 44A and 28 into 44Z and then clears them, so the combined amount shows
    ''' up only once.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_44Z_LIQFAEMPTRAB_
        Try
            With mCONCEPTOS
                ' If 44Z is captured but all captures are zero, its Total keeps its earlier value.
                ' The three source concepts are still cleared further down.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' The sum is taken before the sources are reset. It only reflects 44 and 44A
                    ' once their own methods have run. For example, 44 = 800, 44A = 800 and 28 =
                    ' 50 give 1650.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The sources are reset even on the captured path, so a captured 44Z replaces them
                ' rather than being added to them.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' Like its sources, 44Z counts as neither exempt nor taxed.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out food vouchers for the period. It builds the payable days, a cap based on days
    ''' worked (mvVALE_DIARIO) and a monthly exempt room left after what is already in EX49 for the
    ''' month (mvVALE_MENSUAL). It then sets 45's Total to the voucher amount and its exempt part to
    ''' the smaller of that amount and the room. Any taxed excess goes into PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_45_ValesDespensa
        Dim mvDIAS_PAGO_X_COBRAR As Double
        Dim mvUMA_BRUTA As Double    'Salario minimo o Umaximo
        Dim mvUMA_NETA As Double    'Salario minimo o umaximo que no paga impuestos
        Dim mvVALE_DIARIO As Double    'lo que debe pagar por dia trabajado
        Dim mvVALE_MENSUAL As Double    'lo que debe pagar al mes
        Dim mvAJUSTE_IMPUESTO As Double
        Dim mvVALE_AGUINALDO As Double    'lo que debe pagar al mes
        Dim mvVALE_GANADO As Double    'lo que debe pagar al mes
        Dim mvTRABAJADOR As CLS_TRABAJADORc

        Dim vDIAS_MES As Integer

        Try

            With mPERIODO
                mvTRABAJADOR = mTRABAJADOR
                ' The month length comes from the month of the period's start date. A period
                ' starting in a 28-day February divides by 28 even if it ends in March.
                vDIAS_MES = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                With mCONCEPTOS
                    'calcular lo que deberia pagar

                    'dias a pagar en el periodo
                    mvDIAS_PAGO_X_COBRAR = .Item("DNOM").Total + .Item("DVAC").Total + .Item("DFXV").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total + .Item("SEPD").Total
                    ' Worker types starting with "S" keep the DINCAP, DIASM and DIAST days in the
                    ' count. Every other type has them subtracted.
                    If Mid(mvTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" Then
                        mvDIAS_PAGO_X_COBRAR -= .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total
                    End If
                    ' These day concepts are subtracted for every worker type. The count can
                    ' therefore go to zero or below, and then the amounts computed from it are
                    ' zero or negative.
                    mvDIAS_PAGO_X_COBRAR -= .Item("DIASF").Total
                    mvDIAS_PAGO_X_COBRAR -= .Item("DIASJ").Total
                    mvDIAS_PAGO_X_COBRAR -= .Item("DIASP").Total
                    mvDIAS_PAGO_X_COBRAR -= .Item("DIASR").Total
                    mvDIAS_PAGO_X_COBRAR -= .Item("DIASS").Total
                    mvDIAS_PAGO_X_COBRAR -= .Item("DIASX").Total

                    ' 'Salario minimo o Umaximo = cuanto dice Umaximo o minimo
                    mvUMA_BRUTA = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)    'Salario minimo o Umaximo

                    ' 'Salario minimo o Umaximo que no paga impuestos
                    mvUMA_NETA = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    'Multiplica el SalMin/UMA por 30.4
                    mvVALE_DIARIO = mvUMA_BRUTA * 30.4

                    'lo divide entre los dias del mes y multiplica por los dias trabajados
                    mvVALE_DIARIO = mvVALE_DIARIO / vDIAS_MES * mvDIAS_PAGO_X_COBRAR

                    ' Worked example with UMA_Diario = 100 for both bases, a 30-day month, 15
                    ' payable days and 1000 already in EX49 for the month. mvVALE_DIARIO = 3040 /
                    ' 30 * 15 = 1520, and mvVALE_MENSUAL = 3040 - 1000 = 2040.
                    mvVALE_MENSUAL = mvUMA_NETA * 30.4

                    'calculo lo que ya pago en el mes...
                    mvVALE_MENSUAL = mvVALE_MENSUAL - mANUALES.Item("EX49").AcumuladoMensual

                    'si ya estoy pagando en este periodo
                    'ej... calculo 3.27   pagaria 30.40
                    mvVALE_MENSUAL = IIf(mvVALE_MENSUAL <= 0, 0, mvVALE_MENSUAL)
                    ' For a captured amount, Cap1 is used as is and is not limited by
                    ' mvVALE_DIARIO. Only its exempt share is capped by the remaining monthly
                    ' room.
                    If .Item("45").Capturado = True Then
                        'no debo calcularlo, lo pagan como incentivo...
                        'determinar el monto promedio diario

                        mvAJUSTE_IMPUESTO = .Item("45").Cap1
                        'determinar lo que pagaria de impuestos, 
                        If mvAJUSTE_IMPUESTO > mvVALE_MENSUAL Then
                            ' If Cap1 is greater than the room, only the room is exempt and the
                            ' rest becomes taxed once PSGR is updated.
                            mvVALE_GANADO = mvVALE_MENSUAL
                        Else
                            mvVALE_GANADO = mvAJUSTE_IMPUESTO
                        End If
                    Else

                        ' On the computed path, 45 is cleared first and Cap3 records the payable
                        ' days. If the amount later comes out zero or negative, 45 stays at zero.
                        mvAJUSTE_IMPUESTO = 0
                        .Item("45").Total = 0
                        .Item("45").Cap3 = mvDIAS_PAGO_X_COBRAR

                        mvVALE_AGUINALDO = 0
                        ' "S" workers get ValesDespensaSc spread over the days. Continuing the
                        ' example with ValesDespensaSc = 2000: 2000 / 30 * 15 = 1000. That is
                        ' below the 1520 cap and the 2040 room, so all 1000 is exempt.
                        If Mid(mvTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            mvVALE_AGUINALDO = gPARAMS02.ValesDespensaSc                'Calculo al prommedio diario del mes
                            mvAJUSTE_IMPUESTO = mvVALE_AGUINALDO / vDIAS_MES * mvDIAS_PAGO_X_COBRAR
                        Else
                            mvVALE_AGUINALDO = gPARAMS02.ValesDespensaCp
                            ' Other workers get SueldoDiario times days times the ValesDespensaCp
                            ' factor. For example, 300 * 15 * 0.1 = 450.
                            mvAJUSTE_IMPUESTO = mvTRABAJADOR.SueldoDiario * mvDIAS_PAGO_X_COBRAR * mvVALE_AGUINALDO
                        End If

                        'verifico si supera a lo que debe pagar
                        If mvAJUSTE_IMPUESTO > mvVALE_DIARIO Then
                            ' The computed amount never goes above the day-based cap.
                            mvAJUSTE_IMPUESTO = mvVALE_DIARIO
                        End If
                        'determinar lo que pagaria de impuestos, 
                        If mvAJUSTE_IMPUESTO > mvVALE_MENSUAL Then
                            ' Any amount above the monthly room is left out of the exempt share.
                            mvVALE_GANADO = mvVALE_MENSUAL
                        Else
                            mvVALE_GANADO = mvAJUSTE_IMPUESTO
                        End If

                    End If

                    ' Nothing is written unless the amount is positive, so a zero or negative
                    ' result leaves EX49 and PSGR untouched.
                    If mvAJUSTE_IMPUESTO > 0 Then
                        .Item("45").Total = mvAJUSTE_IMPUESTO
                        .Item("EX49").Total = mvVALE_GANADO
                        .Item("45").Exento = mvVALE_GANADO
                        ' PSGR gains only the taxed excess, which is Total minus Exento. When
                        ' everything fits inside the room, this adds zero.
                        .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            ' The worker's key is included in the message so the failing employee can be
            ' identified.
            MessageBox.Show("p_45_ValesDespensa_ (" & mvTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the disability subsidy 46 only when gPARAMS02.Subsidio_Incap is nonzero. That same
    ''' setting then decides whether the amount counts as taxed (1) or exempt (2).
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_46_SUBSIDIO_POR_INCAP_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.Subsidio_Incap = 0 Then
                        'el concepto no tiene validez...
                    Else
                        ' Cap1 is treated as days at 40% of the daily wage, for example 500 * 0.4
                        ' * 3 = 600. Cap2 is days at the full wage, and Cap3 is a fixed amount.
                        ' The first nonzero capture wins, and if all are zero Total is left
                        ' unchanged.
                        If .Item("46").Cap1 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 <> 0 Then
                            .Item("46").Total = .Item("46").Cap3
                        End If
                        ' A setting other than 1 or 2 still computes Total here but leaves Exento
                        ' and Gravado as they were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            'esta gravado....
                            .Item("46").Exento = 0
                            .Item("46").Gravado = .Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            .Item("46").Exento = .Item("46").Total
                            .Item("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills disability concepts 46A to 46D from the worker's first advance-disability row, unless
    ''' 46A was captured. The amount depends on the disability type, on whether the worker's
    ''' TipoFactor is in a fixed list, and on the daily or integrated wage. 46A's whole Total is
    ''' then counted as exempt and added to EX46.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_46A_INCAPACIDAD_AL_40
        Dim mvTRABAJADOR As CLS_TRABAJADORc
        Dim mvDIAS_INCAPACIDAD As Integer
        Dim mvCLASIFICACION As String
        Dim mvTIPO_INCAPACIDAD As String
        Dim mvWHERE_INCAPACIDAD As String

        Dim mvpINCAP_40 As Double
        Dim mvpINCAP_60 As Double
        Dim mvpINCAP_RIE As Double
        Dim mvpINCAP_MAT As Double

        Dim mvDRs() As DataRow
        Dim mvDR As DataRow
        Try
            With mCONCEPTOS
                mvTRABAJADOR = mTRABAJADOR
                ' A captured 46A only replaces its own Total. 46B to 46D are left for their own
                ' methods.
                If .Item("46A").Capturado Then
                    'si hay un valor capturado se asigna el monto capturado
                    .Item("46A").Total = .Item("46A").Cap1
                Else
                    'se toman las incapacidades anticipadas ...
                    mvWHERE_INCAPACIDAD = "(CLAVE_TRABAJADOR = '" & mvTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                    ' The quotes in the key are doubled so the DataTable.Select filter still
                    ' parses when the key contains an apostrophe.
                    mvDRs = gdtINCAPACIDADESANTI.Select(mvWHERE_INCAPACIDAD)
                    ' With no rows, the four amounts keep their default zero, so 46A to 46D are
                    ' all reset to zero below.
                    If mvDRs.Length > 0 Then
                        ' Only the first matching row is used, even if the worker has several.
                        mvDR = mvDRs(0)
                        mvDIAS_INCAPACIDAD = CInt(mvDR.Item("duracion"))
                        mvTIPO_INCAPACIDAD = mvDR.Item("tipo")
                        mvCLASIFICACION = mvDR.Item("clasificacion")
                        mvpINCAP_40 = 0
                        mvpINCAP_60 = 0
                        mvpINCAP_RIE = 0
                        mvpINCAP_MAT = 0
                        ' For type EG with a classification starting with "2", three days are
                        ' taken off. For example, 7 days become 4, while 3 days or fewer stay
                        ' unchanged.
                        If mvTIPO_INCAPACIDAD.Trim = "EG" Then
                            If Mid(mvCLASIFICACION, 1, 1) = "2" Then
                                If mvDIAS_INCAPACIDAD > 3 Then
                                    mvDIAS_INCAPACIDAD = mvDIAS_INCAPACIDAD - 3
                                End If
                            End If
                        End If

                        ' InStr returns a position, and any nonzero value counts as True. A factor
                        ' that is a substring of the list also matches. An empty TipoFactor, for
                        ' which InStr returns 1, is not treated as part of the list.
                        If mvTRABAJADOR.TipoFactor.Trim <> "" AndAlso InStr("CB,CC,CD,CE,SA", mvTRABAJADOR.TipoFactor.Trim) Then
                            ' Listed factors pay type EG on the daily wage, split into 40% for 46A
                            ' and 60% for 46B. For example, 400 * 4 days gives 640 and 960.
                            If mvTIPO_INCAPACIDAD.Trim = "EG" Then
                                mvpINCAP_40 = mvTRABAJADOR.SueldoDiario * mvDIAS_INCAPACIDAD * 0.4
                                mvpINCAP_60 = mvTRABAJADOR.SueldoDiario * mvDIAS_INCAPACIDAD * 0.6
                                mvpINCAP_RIE = 0
                                mvpINCAP_MAT = 0
                            Else

                                If mvTIPO_INCAPACIDAD.Trim = "AT" Or mvTIPO_INCAPACIDAD.Trim = "RT" Then
                                    mvpINCAP_40 = 0
                                    mvpINCAP_60 = 0
                                    ' AT and RT go fully to 46C and are based on the integrated
                                    ' wage rather than the daily wage.
                                    mvpINCAP_RIE = mvTRABAJADOR.SueldoIntegrado * mvDIAS_INCAPACIDAD
                                    mvpINCAP_MAT = 0
                                End If
                                ' POS, ENL, PRE and MAT go fully to 46D. Any other type leaves all
                                ' four amounts at zero.
                                If mvTIPO_INCAPACIDAD.Trim = "POS" Or mvTIPO_INCAPACIDAD.Trim = "ENL" Or mvTIPO_INCAPACIDAD.Trim = "PRE" Or mvTIPO_INCAPACIDAD.Trim = "MAT" Then
                                    mvpINCAP_40 = 0
                                    mvpINCAP_60 = 0
                                    mvpINCAP_RIE = 0
                                    mvpINCAP_MAT = mvTRABAJADOR.SueldoIntegrado * mvDIAS_INCAPACIDAD
                                End If
                            End If
                        Else
                            ' Factors outside the list pay type EG only at 60% of the integrated
                            ' wage into 46B, and 46A stays at zero.
                            If mvTIPO_INCAPACIDAD.Trim = "EG" Then
                                'determinar el monto promedio diario
                                mvpINCAP_40 = 0
                                mvpINCAP_60 = mvTRABAJADOR.SueldoIntegrado * mvDIAS_INCAPACIDAD * 0.6
                                mvpINCAP_RIE = 0
                                mvpINCAP_MAT = 0
                            Else
                                If mvTIPO_INCAPACIDAD.Trim = "AT" Or mvTIPO_INCAPACIDAD.Trim = "RT" Then
                                    mvpINCAP_40 = 0
                                    mvpINCAP_60 = 0
                                    mvpINCAP_RIE = mvTRABAJADOR.SueldoIntegrado * mvDIAS_INCAPACIDAD
                                    mvpINCAP_MAT = 0
                                End If
                                If mvTIPO_INCAPACIDAD.Trim = "POS" Or mvTIPO_INCAPACIDAD.Trim = "ENL" Or mvTIPO_INCAPACIDAD.Trim = "PRE" Or mvTIPO_INCAPACIDAD.Trim = "MAT" Then
                                    mvpINCAP_40 = 0
                                    mvpINCAP_60 = 0
                                    mvpINCAP_RIE = 0
                                    mvpINCAP_MAT = mvTRABAJADOR.SueldoIntegrado * mvDIAS_INCAPACIDAD
                                End If
                            End If
                        End If
                    End If
                    ' This overwrites 46B to 46D as well, so their methods must run after this one
                    ' to see these values.
                    .Item("46A").Total = mvpINCAP_40
                    .Item("46B").Total = mvpINCAP_60
                    .Item("46C").Total = mvpINCAP_RIE
                    .Item("46D").Total = mvpINCAP_MAT
                End If
                ' All of 46A counts as exempt.
                .Item("46A").Exento = .Item("46A").Total
                .Item("46A").Gravado = 0
                ' EX46 gathers the exempt parts of 46A to 46E, so it ends as the sum of whichever
                ' of those methods ran.
                .Item("EX46").Total += .Item("46A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If captured, Cap1 replaces the 60% amount left by p_46A_INCAPACIDAD_AL_40. Otherwise that
    ''' amount is kept. Either way, all of it is exempt and is added to EX46.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, _
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_46B_INCAPACIDAD_AL_60
        Try
            With mCONCEPTOS
                If .Item("46B").Capturado Then
                    .Item("46B").Total = .Item("46B").Cap1
                End If
                .Item("46B").Exento = .Item("46B").Total
                .Item("46B").Gravado = 0
                .Item("EX46").Total += .Item("46B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same handling as 46B, applied to the amount p_46A_INCAPACIDAD_AL_40 placed in 46C.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(mTRABAJADOR As CLS_TRABAJADORc, _
                                   mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   mSALDOS As CLS_SALDOS_COLLECTION, _
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_46C_INC_R_TRABAJO
        Try
            With mCONCEPTOS
                If .Item("46C").Capturado Then
                    .Item("46C").Total = .Item("46C").Cap1
                End If
                .Item("46C").Exento = .Item("46C").Total
                .Item("46C").Gravado = 0
                .Item("EX46").Total += .Item("46C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same handling as 46B, applied to the amount p_46A_INCAPACIDAD_AL_40 placed in 46D.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(mTRABAJADOR As CLS_TRABAJADORc, _
                               mPERIODO As CLS_PERIODO, _
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               mSALDOS As CLS_SALDOS_COLLECTION, _
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_46D_INC_MATERNIDAD
        Try
            With mCONCEPTOS
                If .Item("46D").Capturado Then
                    .Item("46D").Total = .Item("46D").Cap1
                End If
                .Item("46D").Exento = .Item("46D").Total
                .Item("46D").Gravado = 0
                .Item("EX46").Total += .Item("46D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 46E is not filled by p_46A_INCAPACIDAD_AL_40. Its Total is Cap1 when captured, or otherwise
    ''' whatever it already held, and all of it is added to EX46 as exempt.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_46E_INC_IMSS_60_N
        Try
            With mCONCEPTOS
                If .Item("46E").Capturado Then
                    .Item("46E").Total = .Item("46E").Cap1
                End If
                .Item("46E").Exento = .Item("46E").Total
                .Item("46E").Gravado = 0
                .Item("EX46").Total += .Item("46E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses Cap1 when captured and otherwise keeps the existing Total. The full amount is added to
    ''' PGR1 and counted as taxed.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_47_REMBOLSO_GAS_MEDI
        Try
            With mCONCEPTOS
                If .Item("47").Capturado Then
                    .Item("47").Total = .Item("47").Cap1
                End If
                ' PGR1 is updated with +=, so running this twice in one calculation would count
                ' the amount twice.
                .Item("PGR1").Total += .Item("47").Total
                .Item("47").Exento = 0
                .Item("47").Gravado = .Item("47").Total - .Item("47").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 47: the captured or existing Total is added to PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, _
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_48_INDEM_X_RIESGO_ENFE
        Try
            With mCONCEPTOS
                If .Item("48").Capturado Then
                    .Item("48").Total = .Item("48").Cap1
                End If
                .Item("PGR1").Total += .Item("48").Total
                .Item("48").Exento = 0
                .Item("48").Gravado = .Item("48").Total - .Item("48").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 47: the captured or existing Total is added to PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_49Y_LIQ_CAJA_AHORRO
        Try
            With mCONCEPTOS
                If .Item("49Y").Capturado Then
                    .Item("49Y").Total = .Item("49Y").Cap1
                End If
                .Item("PGR1").Total += .Item("49Y").Total
                .Item("49Y").Exento = 0
                .Item("49Y").Gravado = .Item("49Y").Total - .Item("49Y").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 47: the captured or existing Total is added to PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_49Z_LIQ_INTERESES_CAJA
        Try
            With mCONCEPTOS
                If .Item("49Z").Capturado Then
                    .Item("49Z").Total = .Item("49Z").Cap1
                End If
                .Item("PGR1").Total += .Item("49Z").Total
                .Item("49Z").Exento = 0
                .Item("49Z").Gravado = .Item("49Z").Total - .Item("49Z").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero capture, in the same way as p_43_ValesGasolina_, without checking
    ''' the Capturado flag. The result is added to PGR1 as fully taxed.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_50_AJUSTE_SUELDOS_NETOS_
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' If all captures are zero, the earlier Total is still added to PGR1.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

End Class
