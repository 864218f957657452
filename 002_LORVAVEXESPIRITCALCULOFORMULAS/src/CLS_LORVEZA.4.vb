' Computes payroll concept amounts for one worker in one period by reading and writing entries of
' a concept collection keyed by code strings, with the result written into each concept's Total,
' Exento and Gravado rather than returned. Many methods take a manual capture first, using the
' first nonzero of Cap1, Cap2 and Cap3 as the amount, and fall back to a formula otherwise. The
' perception methods add their taxable part into the shared accumulator PGR1 with +=, and the
' income tax methods later read PGR1, so perceptions must run first and each only once per
' calculation. Some tax methods overwrite concept 51 while another adds to it, so their relative
' order changes the final tax. Any exception is caught and shown in a message box, leaving
' whatever updates were already made.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.EXTENSION
Imports CONSOFT.EXTENSION

Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO


    ''' <summary>
    ''' When captured, the first nonzero capture becomes the total, and if all three are zero the
    ''' previous Total stays as it was. When not captured, the total comes from the annual
    ''' accumulations passed in mANUALES, not from the current period.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            CONCEPTO = mCONCEPTOS.Item("44A")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                End If
            Else
                ' Annual 54A minus half of annual 71, for example 10,000 - 4,000 / 2 = 8,000; a
                ' missing key throws and lands in the Catch below.
                CONCEPTO.Total = mANUALES.Item("54A").AcumuladoAnual - (mANUALES.Item("71").AcumuladoAnual / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only the captured case computes anything; an uncaptured 44B keeps whatever Total it already
    ''' had, because the Else branch is empty.
    ''' </summary>
    Public Function p_44B_LiquidacionEjercicioAntFondoTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTO As CLS_CONCEPTO
            CONCEPTO = mCONCEPTOS.Item("44B")
            If CONCEPTO.Capturado Then

                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    ' Unlike 44A, a capture with all three values at zero forces the total to
                    ' zero.
                    CONCEPTO.Total = 0
                End If
            Else

            End If

        Catch ex As Exception
            MessageBox.Show("p_44B_LiquidacionEjercicioAntFondoTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as 44B applied to 44C: first nonzero capture, zero if all are zero,
    ''' untouched if not captured.
    ''' </summary>
    Public Function p_44C_LiquidacionEjercicioAntFondoEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTO As CLS_CONCEPTO
            CONCEPTO = mCONCEPTOS.Item("44C")

            If CONCEPTO.Capturado Then

                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else

            End If

        Catch ex As Exception
            MessageBox.Show("p_44C_LiquidacionEjercicioAntFondoEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Food voucher amount: chooses a per-day rate by worker type, wage level and position key, or
    ''' takes a manual capture. It caps the amount at fifteen minimum daily wages, rounds it to
    ''' whole units, splits it into exempt and taxable parts, and adds those parts into EXEN and
    ''' PGR1.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Try

            Dim PASO As CLS_COLLECTION_CONCEPTOS
            Dim DIAS_PAGADOS As Double
            Dim DIAS_MES As Double
            Dim DIAS_LIMITE_GRAVABLE As Double
            Dim dia_agui As Double
            Dim DIAS_TRAB As Double
            Dim VALOR_DIARIO_VD As Double
            Dim VALOR_DIARIO_MINIMO As Double
            Dim MONTO_LIMITE_EXCENTO As Double
            Dim REMUNERACION_DIARIA As Double
            Dim MONTO_EXCENTO As Double
            Dim TOTAL_PERCEPCION_VD As Double
            Dim MONTO_LIMITE_GRAVABLE As Double
            Dim MINIMO_ As Double
            Dim PERIODO As CLS_PERIODO


            PERIODO = mPERIODO
            Trabajador = mTRABAJADOR
            PASO = mCONCEPTOS

            ' Paid days are valid days plus vacation plus pending days plus the captured Cap1 of
            ' 05A (not its Total), for example 15 + 0 + 0 + 0 = 15.
            DIAS_PAGADOS = PASO("DVIG").Total + PASO("DVAC").Total + PASO("DPEND").Total + PASO("05A").Cap1
            VALOR_DIARIO_MINIMO = GetSalarioMinimo_(Trabajador, PERIODO)
            ' Exempt ceiling is fifteen minimum daily wages, rounded to a whole number; Math.Round
            ' without a mode rounds an exact .5 to the even neighbour.
            MONTO_LIMITE_EXCENTO = VALOR_DIARIO_MINIMO * 15
            MONTO_LIMITE_EXCENTO = System.Math.Round(MONTO_LIMITE_EXCENTO, 0)

            ' Holds the same minimum wage as VALOR_DIARIO_MINIMO, fetched a second time, and is
            ' used only for the wage comparison below.
            MINIMO_ = GetSalarioMinimo_(Trabajador, PERIODO)

            'DEL MONTO BRUTO LOS VALES DE DESPENSA QUE NO DEBEN DE SER MAYORES DE:
            If PASO("45").Capturado Then
                ' A captured 45 uses Cap1 only, ignoring Cap2 and Cap3, and the amount is still
                ' capped and rounded afterwards.
                If PASO("45").Cap1 <> 0 Then
                    TOTAL_PERCEPCION_VD = PASO("45").Cap1
                Else
                    TOTAL_PERCEPCION_VD = 0
                End If
            Else
                ' The first character of the trimmed worker type picks the branch; an empty type
                ' yields an empty Mid result and falls to the Else branch.
                If Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    VALOR_DIARIO_VD = gPARAMS02.ValesDespensaSc
                    DIAS_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' One of the two wage comparisons that follow is true for any ordinary number,
                    ' so this proportional amount is replaced by a fixed daily rate.
                    TOTAL_PERCEPCION_VD = VALOR_DIARIO_VD / 30 * DIAS_PAGADOS

                    If mTRABAJADOR.SueldoDiario <= MINIMO_ Then
                        ' With 15 paid days: 12.4667 * 15 = 187.00.
                        TOTAL_PERCEPCION_VD = 12.466666666666667 * DIAS_PAGADOS 'Esta cantidad es de 374, multiplicada por sus días pagados
                    End If
                    If mTRABAJADOR.SueldoDiario > MINIMO_ Then
                        TOTAL_PERCEPCION_VD = 9.4 * DIAS_PAGADOS 'Esta cantidad es de 282, multiplicada por sus días pagados
                    End If
                    ' Position keys are tested after the wage rule, so a listed key overrides it;
                    ' the two key lists share no entries, so at most one of them applies.
                    If mTRABAJADOR.ClavePuesto.Trim = "131" Or mTRABAJADOR.ClavePuesto.Trim = "133" Or _
                       mTRABAJADOR.ClavePuesto.Trim = "141" Or mTRABAJADOR.ClavePuesto.Trim = "180" Or _
                       mTRABAJADOR.ClavePuesto.Trim = "185" Or mTRABAJADOR.ClavePuesto.Trim = "205" Or _
                       mTRABAJADOR.ClavePuesto.Trim = "209" Or mTRABAJADOR.ClavePuesto.Trim = "232" Or _
                       mTRABAJADOR.ClavePuesto.Trim = "236" Then
                        TOTAL_PERCEPCION_VD = 12.866666666666667 * DIAS_PAGADOS
                    End If
                    If mTRABAJADOR.ClavePuesto.Trim = "130" Or mTRABAJADOR.ClavePuesto.Trim = "142" Or _
                       mTRABAJADOR.ClavePuesto.Trim = "146" Or mTRABAJADOR.ClavePuesto.Trim = "179" Or _
                       mTRABAJADOR.ClavePuesto.Trim = "181" Or mTRABAJADOR.ClavePuesto.Trim = "196" Or _
                       mTRABAJADOR.ClavePuesto.Trim = "206" Or mTRABAJADOR.ClavePuesto.Trim = "213" Or _
                       mTRABAJADOR.ClavePuesto.Trim = "233" Or mTRABAJADOR.ClavePuesto.Trim = "240" Then
                        ' With 15 paid days: 16.4667 * 15 = 247.00.
                        TOTAL_PERCEPCION_VD = 16.466666666666665 * DIAS_PAGADOS
                    End If
                Else
                    VALOR_DIARIO_VD = gPARAMS02.ValesDespensaCp
                    DIAS_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) + PASO("DPEND").Total
                    ' For the other worker types the parameter value multiplies the sum of the
                    ' totals of concepts 01, 20 and 05A instead of a day count.
                    TOTAL_PERCEPCION_VD = (PASO("01").Total + PASO("20").Total + PASO("05A").Total) * VALOR_DIARIO_VD
                    ' Keys 117 and 229 replace that product with a daily rate, for example 16.6667
                    ' * 15 = 250.00.
                    If mTRABAJADOR.ClavePuesto.Trim = "117" Or mTRABAJADOR.ClavePuesto.Trim = "229" Then
                        TOTAL_PERCEPCION_VD = 16.666666666666668 * DIAS_PAGADOS
                    End If
                End If
            End If

            ' The cap applies to captured amounts as well as to computed ones.
            If TOTAL_PERCEPCION_VD > MONTO_LIMITE_EXCENTO Then
                TOTAL_PERCEPCION_VD = MONTO_LIMITE_EXCENTO
            End If
            ' The fraction rounds up only when strictly above one half, so 187.50 becomes 187 and
            ' 187.51 becomes 188.
            If TOTAL_PERCEPCION_VD - Decimal.Truncate(CDec(TOTAL_PERCEPCION_VD)) > 0.5 Then
                TOTAL_PERCEPCION_VD = Decimal.Truncate(CDec(TOTAL_PERCEPCION_VD)) + 1
            Else
                TOTAL_PERCEPCION_VD = Decimal.Truncate(CDec(TOTAL_PERCEPCION_VD))
            End If
            PASO("45").Total = TOTAL_PERCEPCION_VD

            ' Exempt part is the smaller of the voucher total and minimum wage times paid days;
            ' with a minimum of 248.93 and 15 days the limit is 3,733.95, so a total of 250 is
            ' fully exempt.
            MONTO_LIMITE_GRAVABLE = VALOR_DIARIO_MINIMO * DIAS_PAGADOS
            MONTO_EXCENTO = IIf(PASO("45").Total <= MONTO_LIMITE_GRAVABLE, PASO("45").Total, MONTO_LIMITE_GRAVABLE)
            PASO("EX49").Total = MONTO_EXCENTO
            ' EXEN and PGR1 grow with +=, so calling this method twice in one calculation counts
            ' the vouchers twice, and it must run before the tax methods that read PGR1.
            PASO("EXEN").Total += PASO("EX49").Total
            PASO("PGR1").Total += PASO("45").Total - PASO("EX49").Total
            PASO("45").Exento = MONTO_EXCENTO
            PASO("45").Gravado = PASO("45").Total - PASO("45").Exento

        Catch ex As Exception
            ' The message carries the worker key to identify which employee failed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '46 SUBSIDIO POR INCAPACIDAD
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PASO As CLS_COLLECTION_CONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc
            PASO = mCONCEPTOS
            Trabajador = mTRABAJADOR

            ' Cap1 is a day count paid at 40 percent of the daily wage, for example 500 * 0.4 * 3
            ' = 600, while Cap2 and Cap3 are direct amounts; with no capture the previous Total is
            ' kept and is still added below.
            If PASO("46").Cap1 <> 0 Then
                PASO("46").Total = Trabajador.SueldoDiario * 0.4 * PASO("46").Cap1
            ElseIf PASO("46").Cap2 <> 0 Then
                PASO("46").Total = PASO("46").Cap2
            ElseIf PASO("46").Cap3 <> 0 Then
                PASO("46").Total = PASO("46").Cap3
            End If

            ' The whole subsidy is treated as taxable and goes into PGR1, so this must run before
            ' the income tax methods.
            PASO("PGR1").Total += PASO("46").Total
            PASO("46").Exento = 0
            PASO("46").Gravado = PASO("46").Total - PASO("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    '50 AJUSTE A SUELDOS INETO
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PASO As CLS_COLLECTION_CONCEPTOS

            PASO = mCONCEPTOS

            ' First nonzero capture becomes the adjustment; with none, the prior Total is kept and
            ' still added fully to PGR1 as taxable.
            If PASO("50").Cap1 <> 0 Then
                PASO("50").Total = PASO("50").Cap1
            ElseIf PASO("50").Cap2 <> 0 Then
                PASO("50").Total = PASO("50").Cap2
            ElseIf PASO("50").Cap3 <> 0 Then
                PASO("50").Total = PASO("50").Cap3
            End If

            PASO("PGR1").Total += PASO("50").Total
            PASO("50").Exento = 0
            PASO("50").Gravado = PASO("50").Total - PASO("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    '51 ISTP CALCULO
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Tax on a profit-sharing payment by marginal rate: tax on a monthly salary, then on that
        ' salary plus a monthly share of the payment. The extra tax divided by the share gives a
        ' rate that is applied to the whole taxable payment. The result is added to concept 51, so
        ' it must run after any method that assigns 51 outright.
        Try
            Dim PASO As CLS_COLLECTION_CONCEPTOS
            Dim DIAS_DEL_MES As Integer
            Dim SDI As Double
            Dim PTU86_GRAVADO As Double
            Dim SDG As Double
            Dim FACTOR_DIAS_MES As Double
            Dim IMPORTE_IMPUESTO_PTU As Double
            Dim impuesto_sin_56_PTU As New CLS_IMPUESTOS
            Dim impuesto_con_valesypagodeptu As New CLS_IMPUESTOS
            Dim impuesto_con_salario_diario_y_vales As New CLS_IMPUESTOS
            Dim IMPUESTO_GO, IMPUESTO_SO As Double
            Dim SDG1, SDG2 As Double

            'CALCULO DE ISPT CON EL REGLAMENTO 79 **************  ANEXO 7 ************* 86 BIS
            PASO = mCONCEPTOS

            ' Monthly salary uses the real length of the period's starting month, for example 300
            ' * 28 = 8,400 for a February of a non-leap year.
            DIAS_DEL_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SDI = mTRABAJADOR.SueldoDiario * DIAS_DEL_MES

            ' This object holds the baseline tax of the salary alone; its ISPT is read back after
            ' the second calculation.
            impuesto_sin_56_PTU.CalculoReglamento113_(SDI)

            If PASO("31").Reglamento = 86 Then

                ' Only concept 31 with rule 86 is processed; its taxable part is the total minus
                ' the exempt part in EX31.
                PTU86_GRAVADO = PASO("31").Total - PASO("EX31").Total
                ' Monthly share of the taxable payment, for example 36,500 / 365 * 30.4 = 3,040.
                SDG1 = PTU86_GRAVADO / 365 * 30.4

                SDG = SDI + SDG1

                impuesto_con_valesypagodeptu.CalculoReglamento113_(SDG)

                IMPUESTO_GO = impuesto_con_valesypagodeptu.ISPT - impuesto_sin_56_PTU.ISPT

                ' A zero share would make the rate a division by zero, so the tax is set to zero
                ' instead.
                If SDG1 <> 0 Then
                    FACTOR_DIAS_MES = IMPUESTO_GO / SDG1
                    ' Continuing the example, if the extra tax is 304 the rate is 0.1 and the tax
                    ' on 36,500 is 3,650.
                    IMPORTE_IMPUESTO_PTU = PTU86_GRAVADO * FACTOR_DIAS_MES
                Else
                    IMPORTE_IMPUESTO_PTU = 0
                End If
            Else
                IMPORTE_IMPUESTO_PTU = 0
            End If

            PASO("51").Total += IMPORTE_IMPUESTO_PTU

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Tax and employment subsidy looked up on the table named by the period, using the accumulated
    ''' taxable perceptions in PGR1. A positive net goes to 51 and a negative one is stored, as a
    ''' negative value, in 51A. Manual captures of 51 or 51A then override the result.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Dim mPERCEPCION As Double
            Dim mISR As Double
            Dim mSUB As Double
            Dim mAJUSTE As Double
            '*****************CALCULO DEL  ISPT ****************************

            Dim PASO As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO


            Trabajador = mTRABAJADOR
            PASO = mCONCEPTOS
            PERIODO = mPERIODO


            mPERCEPCION = PASO("PGR1").Total   'PERCEPCION GRAVADA PARA CALCULO DE ISPT
            mISR = 0   'ISPT
            mSUB = 0   'SUBSIDIO EMPLEO MENOS SUBSIDIO PAGADO
            ' With no positive taxable income both amounts stay zero, which makes the net zero
            ' below.
            If mPERCEPCION > 0 Then
                mISR = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mPERCEPCION)
                mSUB = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mPERCEPCION)
            End If
            PASO("IMP1").Total = mISR
            PASO("CRED").Total = mSUB

            ' For example, tax 1,200 minus subsidy 200 gives 1,000 in 51; a net of exactly zero
            ' matches neither branch, so 51 and 51A keep their previous totals.
            mAJUSTE = PASO("IMP1").Total - PASO("CRED").Total
            If mAJUSTE > 0 Then
                'ISR A PAGAR
                PASO("51").Total = mAJUSTE
                PASO("51A").Total = 0
            ElseIf mAJUSTE < 0 Then
                'ISR A FAVOR
                PASO("51").Total = 0
                PASO("51A").Total = mAJUSTE
            End If

            ' A captured 51 clears 51A and takes its first nonzero capture; if all captures are
            ' zero, 51 keeps the computed amount.
            If PASO("51").Capturado Then
                PASO("51A").Total = 0

                If Not PASO("51").Cap1 = 0 Then
                    PASO("51").Total = PASO("51").Cap1
                ElseIf Not PASO("51").Cap2 = 0 Then
                    PASO("51").Total = PASO("51").Cap2
                ElseIf Not PASO("51").Cap3 = 0 Then
                    PASO("51").Total = PASO("51").Cap3
                End If

            End If

            ' 51A is checked last, so when both are captured 51A wins and 51 is zeroed.
            If PASO("51A").Capturado Then
                PASO("51").Total = 0

                If Not PASO("51A").Cap1 = 0 Then
                    PASO("51A").Total = PASO("51A").Cap1
                ElseIf Not PASO("51A").Cap2 = 0 Then
                    PASO("51A").Total = PASO("51A").Cap2
                ElseIf Not PASO("51A").Cap3 = 0 Then
                    PASO("51A").Total = PASO("51A").Cap3
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly-averaged income tax: turns PGR1 into a monthly income using days paid. In periods
    ''' after the first of the month it includes the month's accumulated income and days. It reads
    ''' tax, subsidy and employment subsidy brackets for that income, prorates each back to the
    ''' days, and subtracts what was already charged this month. The net lands in 51 or 51S.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Dim mPERCEPCION As Double
            Dim mISR As Double
            Dim mSUB As Double
            Dim mSUPE As Double
            Dim mAJUSTE As Double
            '*****************CALCULO DEL  ISPT ****************************

            Dim PASO As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim MANUAL As CLS_COLLECTION_CONCEPTOS
            Dim DIAS_PERIODO_ As Double
            Dim DIAS_ANTERIORES_ As Double

            Dim TABLAS113 As CLS_TABLAS_IMPUESTOS
            Dim TABLAS114 As CLS_TABLAS_IMPUESTOS
            Dim TABLAS115 As CLS_TABLAS_IMPUESTOS

            Dim FACTOR113_PERCEPCION As Double
            Dim CUOTAFIJA113_PERCEPCION As Double
            Dim EXCEDENTE113_PERCEPCION As Double

            Dim CUOTAFIJA114_SUBSIDIO As Double
            Dim LIMITE114_SUBSIDIO As Double
            Dim CUOTAFIJA115_SUPE As Double

            Dim FACTOR114_SUBSIDIO As Double
            Dim EXCEDENTE114_SUBSIDIO As Double
            Dim EXCEDENTE115_SUPE As Double

            Dim SUBSIDIO_GRAVADORESULTADO As Double
            Dim LIMITE113_PERCEPCION As Double
            Dim LIMITE115_SUPE As Double


            Trabajador = mTRABAJADOR
            PASO = mCONCEPTOS
            PERIODO = mPERIODO
            MANUAL = mANUALES

            ' Days are counted the same way as in the voucher method, including the Cap1 of 05A.
            DIAS_PERIODO_ = PASO("DVIG").Total + PASO("DVAC").Total + PASO("DPEND").Total + PASO("05A").Cap1
            ' Days already paid this month, taken from the monthly accumulations in mANUALES.
            DIAS_ANTERIORES_ = MANUAL("DVIG").AcumuladoMensual + MANUAL("DPEND").AcumuladoMensual + MANUAL("DVAC").AcumuladoMensual

            'VERIFICACIÓN SI TIENE IMPORTE CAPTURADO SOBREESCRIBIR A MANO
            If PASO("PGR1").Cap1 <> 0 Then
                PASO("PGR1").Total = PASO("PGR1").Cap1
            ElseIf Not PASO("PGR1").Cap2 = 0 Then
                PASO("PGR1").Total = PASO("PGR1").Cap2
            ElseIf Not PASO("PGR1").Cap3 = 0 Then
                PASO("PGR1").Total = PASO("PGR1").Cap3
            End If

            'OBTENERMOS EL MONTO DE PERCEPCIONES PARA CALCULO DE ISR
            If PERIODO.IsMesInicio Then
                'PERCEPCIÓN PROMEDIO MENSUAL
                If DIAS_PERIODO_ > 0 Then
                    ' First period of the month: for example 5,000 / 15 * 30.4166 = 10,138.87;
                    ' with zero days the income is zero.
                    mPERCEPCION = PASO("PGR1").Total / DIAS_PERIODO_ * 30.4166
                Else
                    mPERCEPCION = 0
                End If
            Else
                ' Later periods average over all days of the month, for example (5,000 + 5,000) /
                ' (15 + 15) * 30.4166 = 10,138.87.
                mPERCEPCION = PASO("PGR1").Total + MANUAL("PGR1").AcumuladoMensual
                If (DIAS_PERIODO_ + DIAS_ANTERIORES_) <> 0 Then
                    mPERCEPCION = mPERCEPCION / (DIAS_PERIODO_ + DIAS_ANTERIORES_)
                    mPERCEPCION = mPERCEPCION * 30.4166
                Else
                    mPERCEPCION = 0
                End If
            End If

            'OBTENER FACTOR DE CALCULO EN TABLAS DE ISR
            'BUSCAMOS EN LAS TABLAS DE CALCULO SEGUN EL TOTAL DE PERCECIONES
            TABLAS113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPERCEPCION)   ' Calculo del gNOMINA.ISR SEGUN LIMITE INFERIOR, CUOTA FIJA Y EXCEDENTE
            TABLAS114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPERCEPCION)   ' Calculo del gNOMINA.SUBSIDIO SEGUN LIMITE INFERIOR, CUOTA FIJA Y EXCEDENTE
            TABLAS115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPERCEPCION)   ' Calculo del SUPE  SEGUN CUOTA FIJA

            'CALCULO DEL ISR  ( PARA SER SOLO USADA EN LA INTEGRACION DE LOS REGISTROS PATRONALES
            LIMITE113_PERCEPCION = TABLAS113.LimiteInferior
            CUOTAFIJA113_PERCEPCION = TABLAS113.CuotaFija
            EXCEDENTE113_PERCEPCION = TABLAS113.Excedente / 100
            ' Bracket formula: income over the lower limit times the excess rate, plus the fixed
            ' fee; with an illustrative limit 10,000, fee 1,000 and rate 20, the result is 138.87
            ' * 0.20 + 1,000 = 1,027.77.
            FACTOR113_PERCEPCION = (mPERCEPCION - LIMITE113_PERCEPCION) * EXCEDENTE113_PERCEPCION + CUOTAFIJA113_PERCEPCION
            If PERIODO.IsMesInicio Then ' Calculo del gNOMINA.ISPT
                ' Prorated to the days paid, for example 1,027.77 / 30.4166 * 15 = 506.84.
                PASO("IMP1").Total = FACTOR113_PERCEPCION / 30.4166 * DIAS_PERIODO_     '   valor diario * dias pagados
            Else
                ' Tax for all days of the month so far, minus the IMP1 already charged this month,
                ' so the monthly sum matches the tax on the combined days.
                PASO("IMP1").Total = ((FACTOR113_PERCEPCION / 30.4166) * (DIAS_PERIODO_ + DIAS_ANTERIORES_)) - MANUAL("IMP1").AcumuladoMensual     '   valor diario * dias pagados
            End If

            'CALCULO DEL SUBSIDIO CON SU FACTOR DE (.71)
            LIMITE114_SUBSIDIO = TABLAS114.LimiteInferior
            CUOTAFIJA114_SUBSIDIO = TABLAS114.CuotaFija
            EXCEDENTE114_SUBSIDIO = TABLAS114.Excedente / 100
            ' The excess over the subsidy table's lower limit is multiplied by both the tax
            ' table's and the subsidy table's excess rates, plus the fixed fee, and then scaled by
            ' the global FactorSubcidio.
            FACTOR114_SUBSIDIO = ((mPERCEPCION - LIMITE114_SUBSIDIO) * EXCEDENTE113_PERCEPCION * EXCEDENTE114_SUBSIDIO + CUOTAFIJA114_SUBSIDIO) * gPARAMS02.FactorSubcidio
            If PERIODO.IsMesInicio Then     'SUBSIDIO
                PASO("SUBS").Total = FACTOR114_SUBSIDIO / 30.4166 * DIAS_PERIODO_   '   valor diario * dias pagados
            Else
                ' Later periods subtract the worker's SUBS_anterior rather than a monthly
                ' accumulation from mANUALES.
                PASO("SUBS").Total = ((FACTOR114_SUBSIDIO / 30.4166) * (DIAS_PERIODO_ + DIAS_ANTERIORES_)) - Trabajador.SUBS_anterior
            End If

            'CALCULO DEL SUPE (SUBSIDIO PARA EL EMPLEO)
            CUOTAFIJA115_SUPE = TABLAS115.CuotaFija
            If PERIODO.IsMesInicio Then
                PASO("SUPE").Total = CUOTAFIJA115_SUPE / 30.4166 * DIAS_PERIODO_   '   valor diario * dias pagados
            Else
                ' The employment subsidy is only the bracket's fixed fee, prorated the same way as
                ' the tax; a nonzero capture then replaces it.
                PASO("SUPE").Total = (CUOTAFIJA115_SUPE / 30.4166 * (DIAS_PERIODO_ + DIAS_ANTERIORES_)) - MANUAL("SUPE").AcumuladoMensual
            End If
            If PASO("SUPE").Cap1 <> 0 Then
                PASO("SUPE").Total = PASO("SUPE").Cap1
            ElseIf Not PASO("SUPE").Cap2 = 0 Then
                PASO("SUPE").Total = PASO("SUPE").Cap2
            ElseIf Not PASO("SUPE").Cap3 = 0 Then
                PASO("SUPE").Total = PASO("SUPE").Cap3
            End If

            ' Net tax is IMP1 minus both subsidies; a positive net goes to 51, and zero or
            ' negative goes to 51S with 51 set to zero.
            SUBSIDIO_GRAVADORESULTADO = PASO("IMP1").Total - (PASO("SUBS").Total + PASO("SUPE").Total)
            If SUBSIDIO_GRAVADORESULTADO > 0 Then
                'ISR A PAGAR
                PASO("51").Total = SUBSIDIO_GRAVADORESULTADO
                PASO("51S").Total = 0
            Else
                'ISR A FAVOR
                PASO("51").Total = 0
                PASO("51S").Total = SUBSIDIO_GRAVADORESULTADO
            End If


            ' When captured, the first nonzero capture wins; if all three are zero the last branch
            ' sets the total to Cap1, which is zero. Unlike the table version, the 51 and 51S
            ' captures do not clear each other.
            If PASO("51").Capturado Then
                If Not PASO("51").Cap1 = 0 Then
                    PASO("51").Total = PASO("51").Cap1
                ElseIf Not PASO("51").Cap2 = 0 Then
                    PASO("51").Total = PASO("51").Cap2
                ElseIf Not PASO("51").Cap3 = 0 Then
                    PASO("51").Total = PASO("51").Cap3
                ElseIf PASO("51").Cap1 = 0 Then
                    PASO("51").Total = PASO("51").Cap1
                End If
            End If

            If PASO("51S").Capturado Then
                If Not PASO("51S").Cap1 = 0 Then
                    PASO("51S").Total = PASO("51S").Cap1
                ElseIf Not PASO("51S").Cap2 = 0 Then
                    PASO("51S").Total = PASO("51S").Cap2
                ElseIf Not PASO("51S").Cap3 = 0 Then
                    PASO("51S").Total = PASO("51S").Cap3
                ElseIf PASO("51S").Cap1 = 0 Then
                    PASO("51S").Total = PASO("51S").Cap1
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Marginal-rate tax for concepts 30 and 21 under rule 86, using a fixed 30-day month, with the
    ''' result assigned to 51B. Captured 51B or 51D Cap1 replaces only the concept-30 part, and 51B
    ''' is checked first. In periods marked IsEspecial but not IsEspecial2, it then zeroes the
    ''' ordinary tax concepts, so it must run after the tax methods for that clearing to hold.
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PASO As CLS_COLLECTION_CONCEPTOS
            Dim SDI As Double
            Dim PTU86_GRAVADO As Double
            Dim SDG As Double
            Dim FACTOR_DIAS_MES As Double
            Dim IMPORTE_IMPUESTO_PTU As Double
            Dim impuesto_sin_56_PTU As New CLS_IMPUESTOS
            Dim impuesto_con_valesypagodeptu As New CLS_IMPUESTOS
            Dim impuesto_con_salario_diario_y_vales As New CLS_IMPUESTOS
            Dim IMPUESTO_GO, IMPUESTO_SO As Double
            Dim SDG1, SDG2 As Double
            Dim INTERNO As Integer

            'CALCULO DE ISPT CON EL REGLAMENTO 79 **************  ANEXO 7 ************* 86 BIS
            PASO = mCONCEPTOS

            INTERNO = 30
            ' Monthly salary on a fixed 30 days, regardless of the month's real length.
            SDI = mTRABAJADOR.SueldoDiario * INTERNO

            impuesto_sin_56_PTU.CalculoReglamento113_(SDI)

            If PASO("30").Reglamento = 86 Then

                'CALCULO DE IMPUESTO PARA EL PAGO DE AGUINALDO
                If PASO("51B").Capturado Then
                    IMPORTE_IMPUESTO_PTU = PASO("51B").Cap1
                ElseIf PASO("51D").Capturado Then
                    IMPORTE_IMPUESTO_PTU = PASO("51D").Cap1
                Else
                    PTU86_GRAVADO = PASO("30").Total - PASO("EX30").Total
                    ' For example, a taxable part of 7,300 gives 7,300 / 365 * 30 = 600; an extra
                    ' tax of 60 gives a rate of 0.1 and a tax of 730.
                    SDG1 = PTU86_GRAVADO / 365 * INTERNO

                    SDG = SDI + SDG1

                    impuesto_con_valesypagodeptu.CalculoReglamento113_(SDG)

                    IMPUESTO_GO = impuesto_con_valesypagodeptu.ISPT - impuesto_sin_56_PTU.ISPT

                    If SDG1 <> 0 Then
                        FACTOR_DIAS_MES = IMPUESTO_GO / SDG1
                        IMPORTE_IMPUESTO_PTU = PTU86_GRAVADO * FACTOR_DIAS_MES
                    Else
                        IMPORTE_IMPUESTO_PTU = 0
                    End If
                End If
            Else
                IMPORTE_IMPUESTO_PTU = 0
            End If

            ' Concept 21 is added on top with its own marginal rate even when the concept-30 part
            ' came from a capture.
            If PASO("21").Reglamento = 86 Then
                PTU86_GRAVADO = PASO("21").Total - PASO("EX21").Total
                SDG1 = PTU86_GRAVADO / 365 * INTERNO
                SDG = SDI + SDG1
                impuesto_con_salario_diario_y_vales.CalculoReglamento113_(SDG)
                IMPUESTO_GO = impuesto_con_salario_diario_y_vales.ISPT - impuesto_sin_56_PTU.ISPT
                If SDG1 <> 0 Then
                    FACTOR_DIAS_MES = IMPUESTO_GO / SDG1
                    IMPORTE_IMPUESTO_PTU += PTU86_GRAVADO * FACTOR_DIAS_MES
                Else
                    IMPORTE_IMPUESTO_PTU += 0
                End If
            Else
                IMPORTE_IMPUESTO_PTU += 0
            End If
            ' Assigned rather than added, so this replaces any earlier 51B total;
            ' d_51B_AJUSTE_ISPT_ can overwrite it again if it runs later.
            PASO("51B").Total = IMPORTE_IMPUESTO_PTU


            ' Special periods that are not also IsEspecial2 carry only this separate tax, so the
            ' ordinary tax and subsidy concepts are cleared.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                PASO("51A").Total = 0
                PASO("51").Total = 0
                PASO("IMP1").Total = 0
                PASO("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 51D is touched: with Cap3 at zero the total is Cap1; any nonzero Cap3 sets
    ''' the total to 0.01 instead of to a captured amount.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            CONCEPTO = mCONCEPTOS.Item("51D")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap3 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                Else
                    CONCEPTO.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the effective tax rate of the monthly salary to the amount accumulated in PGR3 and
    ''' stores it in 51C; this method takes CLS_TRABAJADOR rather than CLS_TRABAJADORc.
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim PASO As CLS_COLLECTION_CONCEPTOS
            Dim DIAS_DEL_MES As Integer
            Dim SDI As Double
            Dim IMPUESTO_VD As Double = 0
            Dim VALES_A_GRAVAR As Double
            Dim IMPORTE_IMPUESTO_VD As Double
            Dim impuesto_sin_vales As New CLS_IMPUESTOS

            'CALCULO DE ISR CON EL REGLAMENTO 79 **************  ANEXO 7 ************* 86 BIS
            PASO = mCONCEPTOS

            DIAS_DEL_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SDI = mTRABAJADOR.SueldoDiario * DIAS_DEL_MES
            impuesto_sin_vales.CalculoReglamento113_(SDI)
            ' Effective rate is tax divided by salary, for example 900 / 9,000 = 0.1, so a PGR3 of
            ' 500 gives 50 in 51C.
            IMPUESTO_VD = impuesto_sin_vales.ISPT / SDI

            VALES_A_GRAVAR = PASO("PGR3").Total
            IMPORTE_IMPUESTO_VD = VALES_A_GRAVAR * IMPUESTO_VD
            PASO("51C").Total = IMPORTE_IMPUESTO_VD

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero capture replaces 51B whether or not the concept is marked captured; with
    ''' no capture the existing total, such as one set by d_51x_REGLAMENTO_86_, is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PASO As CLS_COLLECTION_CONCEPTOS

            PASO = mCONCEPTOS

            If PASO("51B").Cap1 <> 0 Then
                PASO("51B").Total = PASO("51B").Cap1
            ElseIf PASO("51B").Cap2 <> 0 Then
                PASO("51B").Total = PASO("51B").Cap2
            ElseIf PASO("51B").Cap3 <> 0 Then
                PASO("51B").Total = PASO("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

End Class
