' Computes payroll concepts for one worker and one period inside the partial class CLS_LORVINOR,
' reading and writing items of the CLS_COLLECTION_CONCEPTOS passed in, keyed by concept codes. The
' p_ methods set a concept's Total, Exento and Gravado, and add the taxable part into the running
' PGR1 total. The d_51 methods then read PGR1 and the yearly accumulations in mANUALES to compute
' IMP1 and CRED, and split their difference between concepts 51 and 51A. Because the p_ methods
' use +=, they must run once each and before whichever d_51 variant is used, or the taxable base
' is short or double counted. Every method catches any exception, shows it in a MessageBox and
' returns, leaving whatever totals were already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.REPORTES
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CLS_FUNCIONES

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills concept 45 and its exempt concept EX49, and adds the exempt part to EXEN and the
    ''' taxable part to PGR1. Vales is the count of days used both for the computed amount and for
    ''' the exemption cap. The result is a captured amount when 45 is flagged as captured, otherwise
    ''' SueldoDiario * Vales * a factor from gPARAMS02 picked by CategoriaFactor.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Days for the cap and the amount: DVIG + DVAC + DIASC minus DAUS,
                        ' converted with CInt so a fractional sum is rounded to a whole day.
                        ' Example: 15 + 0 + 0 - 1 gives 14.
                        Dim Vales As Integer = CInt(.Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total - .Item("DAUS").Total)
                        Dim number As Double
                        Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        number = SM * 15.2
                        number = Math.Round(number, 0)
                        ' When 45 is captured, Cap1 is the only capture slot read, and a Cap1 of
                        ' zero forces the amount to 0 rather than falling back to the computed
                        ' value.
                        If .Item("45").Capturado Then
                            If .Item("45").Cap1 <> 0 Then
                                number = .Item("45").Cap1
                            Else
                                number = 0
                            End If
                        Else
                            Dim ValesDespensa As Double
                            ' A CategoriaFactor of "S" after trimming selects ValesDespensaSp; any
                            ' other value, including an empty one, selects ValesDespensaCp.
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                ValesDespensa = gPARAMS02.ValesDespensaSp
                            Else
                                ValesDespensa = gPARAMS02.ValesDespensaCp
                            End If
                            number = (mTRABAJADOR.SueldoDiario * Vales * ValesDespensa)
                        End If
                        ' Rounds to a whole amount only when the fraction is strictly above 0.5,
                        ' so exactly .5 is dropped. Example: 123.6 becomes 124, while 123.5 and
                        ' 123.4 become 123.
                        If (number - (Decimal.Truncate(number))) > 0.5 Then
                            number = Decimal.Truncate(number) + 1
                        Else
                            number = Decimal.Truncate(number)
                        End If
                        .Item("45").Total = number
                        ' The exemption cap is the value from GetSalarioMinimo_ times the day
                        ' count. The exempt part is the smaller of the cap and the amount.
                        ' Example: cap 100 * 14 = 1400 with an amount of 2000 gives EX49 1400, and
                        ' 600 added to PGR1.
                        number = SM * Vales
                        Dim EX49 As Double = IIf(.Item("45").Total <= number, .Item("45").Total, number)
                        .Item("EX49").Total = EX49
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                        .Item("45").Exento = EX49
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 46 from the first nonzero capture slot. Cap1 is a day count paid at 40% of
    ''' SueldoDiario (SueldoDiario 300, Cap1 5 gives 600). Cap2 is a day count at the full daily
    ''' salary, and Cap3 is a fixed amount. When all three are zero, Total keeps whatever it held
    ''' before and is still added to PGR1.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    .Item("PGR1").Total += .Item("46").Total
                    ' The whole amount is treated as taxable, so Gravado equals Total.
                    .Item("46").Exento = 0
                    .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount of concept 50, all of it
    ''' taxable. With no capture, the prior Total is what gets added to PGR1.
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
    ''' Same capture cascade as concept 50, applied to concept 56B: the first nonzero slot becomes
    ''' Total, and the whole Total is added to PGR1 as taxable.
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
    ''' Computes an extra tax for concepts 31 and 31A when their Reglamento is 86, and stores the
    ''' sum in 51B. For each concept, the monthly share of its taxable amount is added to a monthly
    ''' salary base. The tax rise this causes, divided by that share, gives a marginal rate, which
    ''' is then applied to the full taxable amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CF_Inicial As New CLS_IMPUESTOS
        Dim Cuota_Final_30 As New CLS_IMPUESTOS
        Dim Cuota_Final_365 As New CLS_IMPUESTOS
        Try
            Dim baseGravada As Double
            Dim baseTemp As Double
            Dim cuotaFija As Double
            With mCONCEPTOS
                Dim diaMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Despite its name, this holds the daily salary times 30. That monthly figure is
                ' the baseline whose tax is subtracted in both branches below.
                Dim SueldoDiario As Double = mTRABAJADOR.SueldoDiario * 30
                Dim CF_BaseGrav_30 As Double
                Dim CF_BaseGrav_Total As Double
                Dim ISR30 As Double
                Dim Cuota30 As Double
                Dim Cuota365 As Double

                Dim ISRProporcional As Double = 0
                ' Tax on salary alone, computed once and reused as the baseline for both concepts.
                CF_Inicial.CalculoReglamento113_(SueldoDiario)
                'Exento
                If .Item("31").Reglamento = 86 Then
                    ' For 31 only the part above EX31 is used. The monthly share is that amount /
                    ' 365 * 30.4, so a taxable 3650 gives a share of 304.
                    baseGravada = .Item("31").Total - .Item("EX31").Total
                    CF_BaseGrav_30 = baseGravada / 365 * 30.4
                    CF_BaseGrav_Total = SueldoDiario + CF_BaseGrav_30
                    Cuota_Final_30.CalculoReglamento113_(CF_BaseGrav_Total)
                    ' The marginal tax of the share is the tax on salary plus share minus the tax
                    ' on salary alone.
                    ISR30 = Cuota_Final_30.ISPT - CF_Inicial.ISPT

                    ' A zero share would make the rate a division by zero. In that case the
                    ' concept adds nothing.
                    If CF_BaseGrav_30 <> 0 Then
                        Cuota30 = ISR30 / CF_BaseGrav_30
                        ISRProporcional += (baseGravada * Cuota30)
                    Else
                        ISRProporcional += 0
                    End If
                Else
                    ISRProporcional += 0
                End If
                'Exento RD 12
                If .Item("31A").Reglamento = 86 Then
                    ' Unlike 31, concept 31A has no exempt part subtracted, so its whole Total is
                    ' the taxable base. Cuota_Final_30 is recalculated here, so the values left
                    ' from concept 31 do not carry over.
                    baseGravada = .Item("31A").Total
                    CF_BaseGrav_30 = baseGravada / 365 * 30.4
                    CF_BaseGrav_Total = SueldoDiario + CF_BaseGrav_30
                    Cuota_Final_30.CalculoReglamento113_(CF_BaseGrav_Total)
                    ISR30 = Cuota_Final_30.ISPT - CF_Inicial.ISPT

                    If CF_BaseGrav_30 <> 0 Then
                        Cuota30 = ISR30 / CF_BaseGrav_30
                        ISRProporcional += (baseGravada * Cuota30)
                    Else
                        ISRProporcional += 0
                    End If
                Else
                    ISRProporcional += 0
                End If
                .Item("51B").Total = ISRProporcional
            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period's tax IMP1 and credit CRED from a monthly base. At the period ending the
    ''' month, the base is the real accumulated monthly income. Otherwise the current income is
    ''' projected to a full month by days. Manual captures override the computed values, and the net
    ''' of IMP1 minus SUBS and CRED goes to 51 when positive or to 51A when negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim baseGravada As Double
        Dim CF_Inicial As Double
        Dim CF_Actual As Double
        Dim tablaISR As DataTable
        Dim CF_Final As Double
        Dim tLI As Double
        Dim TasaExcedente As Double
        Dim ExcedenteLI As Double
        Dim PTU As Double
        Dim isptComp As Double
        Dim cVales As Decimal
        Dim subEntregado As Decimal
        Dim bonoSub As Decimal

        Dim TI_Inicial As CLS_TABLAS_IMPUESTOS
        Dim TI_Actual As CLS_TABLAS_IMPUESTOS
        Dim TI_Final As CLS_TABLAS_IMPUESTOS
        Dim ImpuestoMens As Double
        Dim Credito As Double

        Dim DiasProyectado As Double
        Dim Dias As Double
        Dim DiasA As Double
        Dim DiasAnterior As Double
        Dim DiasTotal As Double
        Dim ISPTMens As Double
        Dim CUOTAMens As Double

        Dim tExc As Double
        Dim pTEX As Double
        Dim pCF As Double
        Dim pLI As Double
        Dim ISPT_30 As Double
        Dim ISPT_365 As Double
        Dim ISPT_7 As Double
        Dim pCF_365 As Double
        Dim pCF_7 As Double
        Dim cSMex As Decimal
        Dim cSMgrav As Decimal
        Dim SM As Decimal
        Dim ISRRetener As Decimal

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    DiasProyectado = gPARAMS02.DiasProyecta
                    mANUALES = mANUALES
                    'si faltaron en el mes, no estan proyectando?
                    Dias = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total

                    Dias -= .Item("DAUS").Total
                    ' Days already accumulated this month, read from the yearly collection. Added
                    ' to Dias, they are used only to scale a negative 51A at month end.
                    DiasAnterior = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                    DiasTotal = Dias + DiasAnterior
                    ' With no positive taxable income, the whole tax block is skipped and IMP1,
                    ' SUBS and CRED are set to zero in the Else branch.
                    If .Item("PGR1").Total > 0 Then
                        If mPERIODO.IsMesFin = True Then
                            baseGravada = IIf(Dias > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                        Else
                            ' Projection: the earlier taxable income PGR1_anterior plus the
                            ' current one, averaged per day and scaled to DiasProyectado. Example:
                            ' (0 + 4500) / 15 * 30.4 gives 9120. When Dias is not positive, the
                            ' base is 0.
                            baseGravada = IIf(Dias > 0, ((mTRABAJADOR.PGR1_anterior + .Item("PGR1").Total) / Dias) * DiasProyectado, 0)
                        End If

                        ' A nonzero capture slot on PGR1 replaces both the stored total and the
                        ' base, whatever the projection gave. Cap1 is checked first.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            baseGravada = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            baseGravada = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            baseGravada = .Item("PGR1").Total
                        End If

                        ' Only TI_Inicial and TI_Final are read below. The first supplies the
                        ' lower limit, fixed fee and percent rate, and the second supplies the
                        ' credit's fixed fee.
                        TI_Inicial = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravada)
                        TI_Actual = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseGravada)
                        TI_Final = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseGravada)

                        tLI = TI_Inicial.LimiteInferior
                        CF_Inicial = TI_Inicial.CuotaFija
                        TasaExcedente = (TI_Inicial.Excedente) / 100

                        ExcedenteLI = baseGravada - tLI
                        ' Monthly tax = (base - LimiteInferior) * Excedente% + CuotaFija. Example:
                        ' (9120 - 8000) * 0.10 + 500 gives 612.
                        ImpuestoMens = (ExcedenteLI * TasaExcedente) + CF_Inicial

                        ' At month end the tax already recorded this month is subtracted, so this
                        ' period takes the remainder. Otherwise the monthly tax is prorated by
                        ' days: 612 / 30.4 * 15 gives about 301.97.
                        If mPERIODO.IsMesFin = True Then
                            ImpuestoMens -= mANUALES.Item("IMP1").AcumuladoMensual
                        Else
                            ImpuestoMens = (ImpuestoMens / DiasProyectado) * Dias
                        End If

                        .Item("IMP1").Total = ImpuestoMens

                        'Subsidio y credito

                        If .Item("IMP1").Capturado = True Then
                            If .Item("IMP1").Cap1 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            ElseIf .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            ElseIf .Item("IMP1").Cap3 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap3
                            End If
                        End If

                        .Item("SUBS").Total = 0
                        CF_Final = TI_Final.CuotaFija

                        ' The credit follows the same rule as the tax: the month-end remainder
                        ' after the accumulated CRED, or otherwise a proration by Dias over
                        ' DiasProyectado.
                        If mPERIODO.IsMesFin = True Then
                            CF_Final -= mANUALES.Item("CRED").AcumuladoMensual
                        Else
                            CF_Final = (CF_Final / DiasProyectado) * Dias
                        End If
                        Credito = CF_Final

                        .Item("CRED").Total = Credito
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If
                    Else
                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0
                    End If
                    ' When the net is exactly zero, neither branch runs, so 51 and 51A keep the
                    ' values they held before this call.
                    isptComp = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                    If isptComp > 0 Then
                        .Item("51").Total = isptComp
                        .Item("51A").Total = 0
                    ElseIf isptComp < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = isptComp
                    End If
                    ' At month end a negative 51A is scaled by the month's real days over
                    ' DiasProyectado. Example: -300 / 30.4 * 28 gives about -276.3.
                    If mPERIODO.IsMesFin = True And .Item("51A").Total < 0 Then
                        .Item("51A").Total = .Item("51A").Total / DiasProyectado * DiasTotal
                    End If
                    ' The 51 capture zeroes 51A, and the 51A capture below then zeroes 51. So if
                    ' both are flagged, 51A is the one that survives.
                    If .Item("51").Capturado = True Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    If .Item("51A").Capturado = True Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Spreads the tax and credit still owed for the month evenly over the periods left. The
    ''' current income is assumed to repeat in each remaining period, the tables are applied to the
    ''' resulting monthly base, what mANUALES has already recorded is subtracted, and the remainder
    ''' is divided by the number of remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim baseGravada As Double
        Dim tLI As Double
        Dim CF_Inicial As Double
        Dim TasaExcedente As Double
        Dim CF_Actual As Double
        Dim tablaISR As DataTable
        Dim CF_Final As Double
        Dim ExcedenteLI As Double
        Dim PTU As Double
        Dim isptComp As Double
        Dim cVales As Decimal
        Dim subEntregado As Decimal
        Dim bonoSub As Decimal
        Dim TI_Inicial As CLS_TABLAS_IMPUESTOS
        Dim TI_Actual As CLS_TABLAS_IMPUESTOS
        Dim TI_Final As CLS_TABLAS_IMPUESTOS
        Dim ImpuestoMens As Double
        Dim Credito As Double
        Dim DiasProyectado As Double
        Dim Dias As Double
        Dim DiasA As Double
        Dim DiasAnterior As Double
        Dim DiasTotal As Double
        Dim ISPTMens As Double
        Dim CUOTAMens As Double
        Dim Mes As Integer
        Dim pISPT As Double
        Dim pCreditoMensual As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    mANUALES = mANUALES
                    'si faltaron en el mes, no estan proyectando?
                    Mes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    If Mes <= 0 Then Mes = 1

                    ' A captured PGR1 takes Cap1 only, whether or not it is zero, and that value
                    ' is used directly as the monthly base.
                    If .Item("PGR1").Capturado = True Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        baseGravada = .Item("PGR1").Total
                    Else
                        ' Example: current 5000 repeated for 3 periods, plus 5000 already
                        ' accumulated, gives a monthly base of 20000.
                        baseGravada = .Item("PGR1").Total * Mes + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    If .Item("PGR1").Total > 0 Then

                        TI_Inicial = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravada)
                        TI_Actual = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseGravada)
                        TI_Final = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseGravada)

                        ' A captured IMP1 takes Cap1 as its value before the division by Mes
                        ' below, so the captured figure is also split across the remaining
                        ' periods.
                        If .Item("IMP1").Capturado = True Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            tLI = TI_Inicial.LimiteInferior
                            CF_Inicial = TI_Inicial.CuotaFija
                            TasaExcedente = (TI_Inicial.Excedente) / 100
                            ExcedenteLI = baseGravada - tLI
                            ImpuestoMens = (ExcedenteLI * TasaExcedente) + CF_Inicial
                            .Item("IMP1").Total = ImpuestoMens - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        ' The credit is the TI_Final fixed fee minus the CRED already accumulated,
                        ' or Cap1 when captured, and it is divided by Mes the same way as IMP1.
                        If .Item("CRED").Capturado = True Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            CF_Final = TI_Final.CuotaFija
                            .Item("CRED").Total = CF_Final - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        'posteriormente los divide entre el #mes

                        .Item("IMP1").Total = .Item("IMP1").Total / Mes
                        .Item("CRED").Total = .Item("CRED").Total / Mes

                    Else
                        ' SUBS is reset only on this branch. The variable named PTU below
                        ' subtracts only CRED, so SUBS does not affect the net here.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If

                    ' The net tax for the period. A positive value goes to 51 and a negative one
                    ' to 51A, and exactly zero leaves both as they were.
                    PTU = .Item("IMP1").Total - .Item("CRED").Total

                    If PTU > 0 Then
                        .Item("51").Total = PTU
                        .Item("51A").Total = 0
                    ElseIf PTU < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = PTU
                    End If

                    ' The capture overrides run in a fixed order: 51 first, then 51A. If both are
                    ' flagged, the 51A capture runs last and sets 51 to zero.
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
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like d_51_ISPT_Proyecta, but the remaining periods are projected at the daily salary, and
    ''' the tax and credit are prorated by the current period's days. Only categories "SEMANAL" and
    ''' "QUINCENAL" get a computed IMP1 or CRED. A negative net, treated as a subsidy, is kept only
    ''' in the period ending the month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim baseGravada As Double
        Dim Mes As Double
        Dim pISPT As Double
        Dim pCreditoMensual As Double
        Dim CreditoCumplido As Boolean


        Dim baseTemp As Double
        Dim tLI As Double
        Dim CF_Inicial As Double
        Dim TasaExcedente As Double
        Dim CF_Actual As Double
        Dim tablaISR As DataTable
        Dim CF_Final As Double
        Dim ExcedenteLI As Double
        Dim PTU As Double
        Dim isptComp As Double
        Dim cVales As Decimal
        Dim subEntregado As Decimal
        Dim bonoSub As Decimal
        Dim TI_Inicial As CLS_TABLAS_IMPUESTOS
        Dim TI_Actual As CLS_TABLAS_IMPUESTOS
        Dim TI_Final As CLS_TABLAS_IMPUESTOS
        Dim ImpuestoMens As Double
        Dim Credito As Double
        Dim DiasProyectado As Double
        Dim Dias As Integer
        Dim DiasA As Double
        Dim DiasAnterior As Double
        Dim DiasTotal As Double
        Dim ISPTMens As Double
        Dim CUOTAMens As Double
        Dim pXDia As Integer
        Dim multiplo As Integer
        Dim proyTotal As Integer
        Dim proyDias As Double

        Dim dVig As Double
        Dim dAus As Integer

        Dim FactorProy As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    mANUALES = mANUALES
                    'si faltaron en el mes, no estan proyectando?
                    Mes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    If Mes <= 0 Then Mes = 1

                    ' Days per period: 7 for "SEMANAL", and 15 for any other category.
                    pXDia = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)

                    ' Days of the future periods only, after the current one. With Mes 3 in a
                    ' 15-day category, this is 45 - 15 = 30. With Mes 1, or at month end, it is 0.
                    proyDias = IIf(mPERIODO.IsMesFin, 0, Mes * pXDia)

                    If proyDias > 0 Then
                        proyDias -= pXDia
                    End If


                    ' Days from the current period to month end, used as the proration divisor
                    ' when it is not month end. Because Mes is at least 1, it is at least 7 there.
                    ' At month end it is 0 but not used.
                    DiasProyectado = IIf(mPERIODO.IsMesFin, 0, Mes * pXDia)

                    ' Days in the whole month by period count, used only to scale a negative 51A
                    ' at month end. Example: 2 periods * 15 gives 30.
                    proyTotal = mPERIODO.SecuenciasMes * pXDia


                    'dias puntuales o diferentes de cero, impuestos

                    dVig = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                    ' Dias is an Integer, so the sum of current and accumulated days is rounded on
                    ' assignment.
                    Dias = dVig + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual


                    If .Item("PGR1").Capturado = True Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        baseGravada = .Item("PGR1").Total
                    Else
                        ' Example: current 4500, nothing accumulated, daily salary 300 * 15
                        ' projected days gives a monthly base of 9000.
                        baseGravada = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * proyDias
                    End If

                    If .Item("PGR1").Total > 0 Then

                        TI_Inicial = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravada)
                        TI_Actual = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseGravada)
                        TI_Final = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseGravada)

                        If .Item("IMP1").Capturado = True Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            tLI = TI_Inicial.LimiteInferior
                            CF_Inicial = TI_Inicial.CuotaFija
                            TasaExcedente = (TI_Inicial.Excedente) / 100
                            ExcedenteLI = baseGravada - tLI
                            ImpuestoMens = (ExcedenteLI * TasaExcedente) + CF_Inicial

                            'para los semanales mulitplicamos los dias Diferentes de cero por los periodos

                            If mPERIODO.Categoria = "SEMANAL" Then

                                If mPERIODO.IsMesFin Then
                                    If Dias + dVig = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = ImpuestoMens - mANUALES.Item("IMP1").AcumuladoMensual
                                    End If
                                Else
                                    If Dias + dVig = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = ((ImpuestoMens - mANUALES.Item("IMP1").AcumuladoMensual) / DiasProyectado) * dVig
                                    End If
                                End If
                            End If

                            ' In the fortnightly non-month-end case, the full monthly tax is
                            ' prorated by dVig / DiasProyectado without subtracting the
                            ' accumulated IMP1. Example: 600 / 30 * 15 gives 300. A category that
                            ' is neither "SEMANAL" nor "QUINCENAL" leaves IMP1 untouched.
                            If mPERIODO.Categoria = "QUINCENAL" Then

                                If mPERIODO.IsMesFin Then
                                    If Dias + dVig = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = ImpuestoMens - mANUALES.Item("IMP1").AcumuladoMensual
                                    End If
                                Else
                                    If Dias + dVig = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = (ImpuestoMens / DiasProyectado) * dVig
                                    End If
                                End If
                            End If


                        End If

                        If .Item("CRED").Capturado = True Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            CF_Final = TI_Final.CuotaFija
                            ' A positive credit fixed fee is prorated by the same weekly and
                            ' fortnightly rules as IMP1. A zero or negative fee leads to the Else
                            ' branch, which reverses any credit already given this month.
                            If CF_Final > 0 Then
                                'significa que hay subsidio
                                If mPERIODO.Categoria = "SEMANAL" Then
                                    If mPERIODO.IsMesFin Then
                                        If Dias + dVig = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = CF_Final - mANUALES.Item("CRED").AcumuladoMensual
                                        End If
                                    Else
                                        If Dias + dVig = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = ((CF_Final - mANUALES.Item("CRED").AcumuladoMensual) / DiasProyectado) * dVig
                                        End If
                                    End If
                                End If
                                If mPERIODO.Categoria = "QUINCENAL" Then
                                    If mPERIODO.IsMesFin Then
                                        If Dias + dVig = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = CF_Final - mANUALES.Item("CRED").AcumuladoMensual
                                        End If
                                    Else
                                        If Dias + dVig = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = (CF_Final / DiasProyectado) * dVig
                                        End If
                                    End If
                                End If

                            Else
                                'significa que no hay subsidio
                                .Item("CRED").Total = 0
                                'calcularlo de forma independiente, aun cuando no hay impuesto
                                If mANUALES.Item("CRED").AcumuladoMensual > 0 Then
                                    ' Example: an accumulated credit of 200 gives CRED -200, which
                                    ' raises IMP1 - CRED by 200 for this period.
                                    .Item("CRED").Total = mANUALES.Item("CRED").AcumuladoMensual * -1
                                End If
                            End If
                        End If

                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                    End If

                    PTU = .Item("IMP1").Total - .Item("CRED").Total

                    If PTU > 0 Then
                        .Item("51").Total = PTU
                        .Item("51A").Total = 0
                    ElseIf PTU < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = PTU
                    End If

                    ' Outside month end, a nonzero 51A clears both results and sets CRED equal to
                    ' IMP1, so the net for the period is zero.
                    If mPERIODO.IsMesFin = False And .Item("51A").Total <> 0 Then
                        .Item("51").Total = 0 'si llegara a existir un subsidio caso raro
                        .Item("51A").Total = 0 'para los subsidios ya que solo seria necesario en la ultima quincena del mes
                        .Item("CRED").Total = .Item("IMP1").Total

                    End If

                    If mPERIODO.IsMesFin = True And .Item("51A").Total < 0 Then
                        ' At month end a negative 51A is scaled by the month's DVIG and SEPD days
                        ' over proyTotal. Example: -300 / 30 * 25 gives -250.
                        .Item("51A").Total = (.Item("51A").Total / proyTotal) * (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + dVig)
                    End If
                    ' Captures override in order 51 then 51A, each zeroing the other, so the 51A
                    ' capture wins when both are flagged.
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


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes IMP1 and CRED directly from the table named by the period's Tabla_Ispt, applied to
    ''' the current PGR1 alone, with no projection or accumulation. The net then goes to 51 or 51A,
    ''' with the same capture overrides as the other variants.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim baseGravada As Double
        Dim isptComp As Double
        Dim CF_Final As Double
        Dim Credito As Double
        Dim ISPTMens As Double
        Dim CUOTAMens As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    baseGravada = .Item("PGR1").Total

                    ISPTMens = 0
                    CUOTAMens = 0
                    ' With a base of zero or less, the tables are not consulted, and IMP1 and CRED
                    ' are both set to 0.
                    If baseGravada > 0 Then
                        ISPTMens = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, baseGravada)
                        CUOTAMens = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, baseGravada)
                    End If
                    .Item("IMP1").Total = ISPTMens
                    .Item("CRED").Total = CUOTAMens

                    ' A net of exactly zero leaves 51 and 51A holding their previous values, since
                    ' neither branch assigns them.
                    isptComp = .Item("IMP1").Total - .Item("CRED").Total
                    If isptComp > 0 Then
                        .Item("51").Total = isptComp
                        .Item("51A").Total = 0
                    ElseIf isptComp < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = isptComp
                    End If
                    If .Item("51").Capturado = True Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    ' Checked after the 51 capture, so when both are flagged, this capture sets 51
                    ' to zero and 51A's captured value stands.
                    If .Item("51A").Capturado = True Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
