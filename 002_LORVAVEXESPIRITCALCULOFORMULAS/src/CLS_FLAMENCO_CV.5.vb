' Computes and overrides payroll concept totals for one worker in one period, working in place on
' a concept collection keyed by short codes such as "51", "51A", "51B", "IMP1", "CRED" and "PGR1".
' Each method takes the worker, the period and the current concepts. Some also take
' month-accumulated concepts (read through AcumuladoMensual) or balance records. None returns a
' value. Captured values Cap1, Cap2 and Cap3 usually replace a computed Total, with the first
' non-zero one winning. Several methods read totals that other steps write, such as PGR1, IMP1,
' CRED, 890Z and 590Z, so the order of calls matters. Each method catches its own exceptions and
' shows them in a message box, which can leave the collection partly updated.
Imports System.Math
Imports System.Data.SqlClient

Partial Public Class CLS_FLAMENCO_CV : Implements I_FORMULARIO



    ''' <summary>
    ''' Sets concept 50's Total from the first non-zero of Cap1, Cap2 and Cap3, checked in that
    ''' order. If all three are zero, Total keeps the value it already had. For example, Cap1 = 0
    ''' and Cap2 = 1200 give Total 1200, Exento 0 and Gravado 1200.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1

                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2

                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3

                End If

                ' Exento is zeroed before Gravado is derived, so Gravado always equals Total.
                ' Swapping these two lines would subtract whatever Exento held before.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With

        Catch ex As Exception
            ' Any exception, such as a missing "50" key, is shown to the user and swallowed, so
            ' the caller carries on with the collection as it stands.
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When 890Z is flagged as captured, Cap1 replaces its Total even if Cap1 is zero. Otherwise
    ''' Total keeps whatever an earlier step, such as d_51D_AjusteAnualIspt, put there.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("890Z").Capturado Then
                        .Item("890Z").Total = .Item("890Z").Cap1
                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_890Z_AJUSTE_, applied to 590Z: a captured flag makes Cap1 the Total, zero
    ''' included, and otherwise Total is left untouched.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("590Z").Capturado Then
                        .Item("590Z").Total = .Item("590Z").Cap1
                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills 51B with the tax for payments under Reglamento 86, checking 31, 31B, 31C, 03 and 04A.
    ''' Each payment is turned into a monthly slice by dividing by 365 and multiplying by 30.4. The
    ''' slice is added to a base monthly salary, and the tax on that sum minus the tax on the base
    ''' alone gives an effective rate on the slice. That rate is then applied to the whole payment,
    ''' and the five results are summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSueldoMensual As Double
        Dim mSueldoMensual03 As Double
        Dim mGravadoEX31 As Double
        Dim mPorcISR_EX31 As Double
        Dim mPrimaVacGravado As Double
        Dim mIsrCalculoE31 As Double
        Dim mIsrCalculoE03 As Double
        Dim mIsrCalculoE04A As Double
        Dim mDias As Integer
        Dim kGravadoE31 As Double
        Dim kGravadoE31C As Double
        Dim kGRavado03 As Double
        Dim kGRavadoE04A As Double


        ' mREFORMA_ISR2012 holds the tax of the base salary alone, computed once and subtracted in
        ' every branch. mREFORMA_ISR2D18 is recomputed in each branch, so each branch must read
        ' its ISPT right after its own call.
        Dim mREFORMA_ISR2012 As New CLS_IMPUESTOS
        Dim mREFORMA_ISR2D18 As New CLS_IMPUESTOS 'ISR sin subsidio
        Dim mREFORMA_ISR2D18_EMPLEADO As New CLS_IMPUESTOS 'ISR sin subsidio al empleo

        Try

            With mCONCEPTOS

                ' The day count comes from the calendar month of the period's start date, for
                ' example 31 for a start in March. The base salary therefore changes from month to
                ' month for the same daily wage.
                mDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mSueldoMensual = mTRABAJADOR.SueldoDiario * mDias

                ' Accumulators start at zero, so any concept whose Reglamento is not 86 adds
                ' nothing to the final sum.
                kGravadoE31 = 0
                kGravadoE31C = 0
                kGRavado03 = 0
                kGRavadoE04A = 0

                'Calculo del Sueldo Mensual Neto
                mREFORMA_ISR2012.CalculoReglamento113SinSubsEmp_(mSueldoMensual)

                'Gravado Extraordinario 31
                If .Item("31").Reglamento = 86 Then
                    ' For concept 31, only the part not covered by EX31 is taxed. Example: a 31
                    ' total of 5000 and an EX31 total of 1350 give 3650.
                    mGravadoEX31 = (.Item("31").Total - .Item("EX31").Total)
                    ' Continuing the example, 3650 / 365 * 30.4 = 304, the slice added to the base
                    ' salary.
                    mPrimaVacGravado = ((mGravadoEX31 / 365) * 30.4)
                    mSueldoMensual03 = mSueldoMensual + mPrimaVacGravado

                    'Calculo del Sueldo Mensual + Prima Vacacional Gravado Ext. 31
                    mREFORMA_ISR2D18.CalculoReglamento113SinSubsEmp_(mSueldoMensual03)

                    ' This is the extra tax caused by the slice: the tax on base + 304 minus the
                    ' tax on the base alone.
                    mIsrCalculoE31 = (mREFORMA_ISR2D18.ISPT - mREFORMA_ISR2012.ISPT)

                    ' The zero check prevents division by zero, for instance when 31's total
                    ' equals EX31's. Negative slices are not excluded.
                    If mPrimaVacGravado <> 0 Then

                        ' Example: a tax difference of 60.8 on a slice of 304 gives a rate of 0.2,
                        ' and 3650 * 0.2 = 730 is added to kGravadoE31.
                        mPorcISR_EX31 = mIsrCalculoE31 / mPrimaVacGravado
                        kGravadoE31 = kGravadoE31 + (mGravadoEX31 * mPorcISR_EX31)

                    Else
                        kGravadoE31 += 0
                    End If

                Else
                    kGravadoE31 += 0
                End If


                'Gravado Extraordinario 31B
                If .Item("31B").Reglamento = 86 Then
                    ' Concept 31B uses its full Total with no exempt part deducted. Its result is
                    ' added to the same kGravadoE31 as concept 31, so the two add together.
                    mGravadoEX31 = .Item("31B").Total
                    mPrimaVacGravado = ((mGravadoEX31 / 365) * 30.4)
                    mSueldoMensual03 = mSueldoMensual + mPrimaVacGravado

                    mREFORMA_ISR2D18.CalculoReglamento113SinSubsEmp_(mSueldoMensual03)

                    mIsrCalculoE31 = (mREFORMA_ISR2D18.ISPT - mREFORMA_ISR2012.ISPT)

                    If mPrimaVacGravado <> 0 Then

                        mPorcISR_EX31 = mIsrCalculoE31 / mPrimaVacGravado
                        kGravadoE31 = kGravadoE31 + (mGravadoEX31 * mPorcISR_EX31)

                    Else
                        kGravadoE31 += 0
                    End If

                Else
                    kGravadoE31 += 0
                End If


                'Gravado Extraordinario 31C
                If .Item("31C").Reglamento = 86 Then
                    ' Concept 31C follows the same formula on its full Total, but its result is
                    ' assigned to its own accumulator rather than added.
                    mGravadoEX31 = .Item("31C").Total
                    mPrimaVacGravado = ((mGravadoEX31 / 365) * 30.4)
                    mSueldoMensual03 = mSueldoMensual + mPrimaVacGravado

                    mREFORMA_ISR2D18.CalculoReglamento113SinSubsEmp_(mSueldoMensual03)

                    mIsrCalculoE31 = (mREFORMA_ISR2D18.ISPT - mREFORMA_ISR2012.ISPT)

                    If mPrimaVacGravado <> 0 Then

                        mPorcISR_EX31 = mIsrCalculoE31 / mPrimaVacGravado
                        kGravadoE31C = (mGravadoEX31 * mPorcISR_EX31)

                    Else
                        kGravadoE31C = 0
                    End If

                Else
                    kGravadoE31C = 0
                End If


                'Prima Vacacional Gravado
                'Tipo de ISR 86
                If .Item("03").Reglamento = 86 Then

                    ' Concept 03 follows the same formula on its full Total. The rate variable and
                    ' the slice variable are reused from the earlier branches and overwritten
                    ' here.
                    mGravadoEX31 = (.Item("03").Total)
                    mPrimaVacGravado = ((mGravadoEX31 / 365) * 30.4)
                    mSueldoMensual03 = mSueldoMensual + mPrimaVacGravado

                    'Calculo del Sueldo Mensual + Prima Vacacional
                    mREFORMA_ISR2D18.CalculoReglamento113SinSubsEmp_(mSueldoMensual03)

                    mIsrCalculoE03 = (mREFORMA_ISR2D18.ISPT - mREFORMA_ISR2012.ISPT)

                    If mPrimaVacGravado <> 0 Then

                        mPorcISR_EX31 = mIsrCalculoE03 / mPrimaVacGravado
                        kGRavado03 = (mGravadoEX31 * mPorcISR_EX31)

                    Else
                        kGRavado03 = 0
                    End If

                Else
                    kGRavado03 = 0
                End If


                'Prima PTU
                'Tipo de ISR 86
                If .Item("04A").Reglamento = 86 Then

                    ' Concept 04A follows the same formula on its full Total. The 51B assignment
                    ' that follows adds kGravadoE31, kGRavado03, kGravadoE31C and kGRavadoE04A.
                    mGravadoEX31 = .Item("04A").Total
                    mPrimaVacGravado = ((mGravadoEX31 / 365) * 30.4)
                    mSueldoMensual03 = mSueldoMensual + mPrimaVacGravado

                    'Calculo del Sueldo Mensual + Prima Vacacional
                    mREFORMA_ISR2D18.CalculoReglamento113SinSubsEmp_(mSueldoMensual03)

                    mIsrCalculoE04A = (mREFORMA_ISR2D18.ISPT - mREFORMA_ISR2012.ISPT)

                    If mPrimaVacGravado <> 0 Then

                        mPorcISR_EX31 = mIsrCalculoE04A / mPrimaVacGravado
                        kGRavadoE04A = (mGravadoEX31 * mPorcISR_EX31)

                    Else
                        kGRavadoE04A = 0
                    End If

                Else
                    kGRavadoE04A = 0
                End If


                '***************************
                'Calculo del ISR Retenido
                '***************************
                .Item("51B").Total = kGravadoE31 + kGRavado03 + kGravadoE31C + kGRavadoE04A

            End With

        Catch ex As Exception
            ' 51B is written only after every branch has finished. An exception in any branch
            ' therefore leaves 51B at its previous value.
            MessageBox.Show("CLS_FLAMENCO_CV.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the whole calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla with the same three
    ''' arguments. Any exception it raises is shown and swallowed here.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the month's tax into IMP1 and the credit into CRED, then splits IMP1 minus CRED
    ''' into 51 (positive) or 51A (zero or negative). In the first period of a month, income is
    ''' scaled to a monthly figure by days and the tax is scaled back down. In later periods,
    ''' month-to-date income is used and tax already recorded this month is subtracted. At month
    ''' end, negative tax is either returned through 800 or cleared, and captured values can
    ''' override 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Values from mANUALES are read through AcumuladoMensual, the amounts already
                    ' recorded earlier in the same month.
                    Dim mCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                    Dim LimiteInferior, CuotaFija, Excedente, ISPT_mensual As Double

                    'Vigentes
                    Dim VigentesTotal, VigentesAcumulados As Double
                    Dim SueldoNetoMen As Double

                    ' The period's days are the sum of the DVIG, DIAS, DPEND and DPXP totals. They
                    ' serve as the divisor and multiplier whenever income or tax is scaled by
                    ' days.
                    VigentesTotal = .Item("DVIG").Total
                    VigentesAcumulados = mCONCEPTOS_ANUALES.Item("DVIG").AcumuladoMensual
                    VigentesTotal = VigentesTotal + .Item("DIAS").Total + .Item("DPEND").Total + .Item("DPXP").Total

                    VigentesAcumulados = VigentesAcumulados + mCONCEPTOS_ANUALES.Item("DPEND").AcumuladoMensual + _
                                                              mCONCEPTOS_ANUALES.Item("DIAS").AcumuladoMensual + _
                                                              mCONCEPTOS_ANUALES.Item("DPXP").AcumuladoMensual

                    ' In the first period of the month, PGR1 + PSGR is scaled to a monthly amount.
                    ' Example: 5000 over 15 days gives 5000 / 15 * 30.4166 ≈ 10138.87.
                    If mPERIODO.IsMesInicio Then
                        If VigentesTotal > 0 Then
                            ' With zero or negative days the monthly income is set to 0 instead of
                            ' dividing.
                            SueldoNetoMen = ((.Item("PGR1").Total + .Item("PSGR").Total) / VigentesTotal) * 30.4166
                        Else
                            SueldoNetoMen = 0
                        End If
                    Else
                        ' In later periods, the current amounts plus the amounts accumulated
                        ' earlier this month give month-to-date income, with no day scaling.
                        SueldoNetoMen = .Item("PGR1").Total + mCONCEPTOS_ANUALES.Item("PGR1").AcumuladoMensual + _
                                        .Item("PSGR").Total + mCONCEPTOS_ANUALES.Item("PSGR").AcumuladoMensual
                    End If

                    ' The first non-zero capture of PGR1 replaces its Total and recomputes monthly
                    ' income from PGR1 alone (PSGR is dropped), scaled by days. This happens in
                    ' every period, not only the first of the month.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        SueldoNetoMen = IIf(VigentesTotal > 0, (.Item("PGR1").Total / VigentesTotal) * 30.4166, 0)

                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        SueldoNetoMen = IIf(VigentesTotal > 0, (.Item("PGR1").Total / VigentesTotal) * 30.4166, 0)

                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        SueldoNetoMen = IIf(VigentesTotal > 0, (.Item("PGR1").Total / VigentesTotal) * 30.4166, 0)

                    End If

                    Dim obj113 As CLS_TABLAS_IMPUESTOS = Nothing
                    Dim obj114 As CLS_TABLAS_IMPUESTOS = Nothing
                    Dim obj115 As CLS_TABLAS_IMPUESTOS = Nothing

                    ' Each table lookup is keyed on the monthly income. obj113 supplies the
                    ' bracket for the tax and obj115 the credit amount. If a lookup returns
                    ' Nothing, reading its properties throws and the error goes to the message
                    ' box.
                    obj113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoNetoMen)
                    obj114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoNetoMen)
                    obj115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoNetoMen)

                    LimiteInferior = obj113.LimiteInferior
                    CuotaFija = obj113.CuotaFija
                    Excedente = obj113.Excedente / 100
                    ' Example: income 10000, LimiteInferior 8000, Excedente 20 (used as 0.20) and
                    ' CuotaFija 500 give (2000 * 0.20) + 500 = 900.
                    ISPT_mensual = ((SueldoNetoMen - LimiteInferior) * Excedente) + CuotaFija

                    If mPERIODO.IsMesInicio Then
                        ' The monthly tax is prorated to this period's days. Example: 900 /
                        ' 30.4166 * 15 ≈ 443.8.
                        .Item("IMP1").Total = (ISPT_mensual / 30.4166) * VigentesTotal
                    Else
                        ' In later periods, tax already recorded this month is subtracted, so IMP1
                        ' holds only this period's share. It is negative if earlier periods
                        ' recorded more.
                        .Item("IMP1").Total = ISPT_mensual - mCONCEPTOS_ANUALES.Item("IMP1").AcumuladoMensual
                    End If
                    ' A captured IMP1 takes the first non-zero of Cap1, Cap2 and Cap3. If all are
                    ' zero, the Else branch sets Total to Cap1, which is zero.
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then

                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then

                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then

                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        Else
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        End If
                    End If

                    ' SUBS and SUBN are always cleared by this method, whatever their earlier
                    ' values.
                    .Item("SUBS").Total = 0
                    .Item("SUBN").Total = 0

                    'Credito al salario
                    Dim CALCULO_CREDITO As Double

                    ' The credit is table 115's CuotaFija for the monthly income. It is prorated
                    ' or reduced by the month's accumulated credit in the same way as IMP1.
                    CALCULO_CREDITO = obj115.CuotaFija

                    If mPERIODO.IsMesInicio Then
                        .Item("CRED").Total = (CALCULO_CREDITO / 30.4166) * VigentesTotal
                    Else
                        .Item("CRED").Total = CALCULO_CREDITO - mCONCEPTOS_ANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' A captured CRED always takes Cap1, even a zero Cap1, unlike the
                    ' Cap1/Cap2/Cap3 cascade used for IMP1.
                    If .Item("CRED").Capturado Then

                        .Item("CRED").Total = .Item("CRED").Cap1

                    End If

                    ' Example: IMP1 443.8 and CRED 200 give 51 = 243.8 and 51A = 0. IMP1 100 and
                    ' CRED 200 give 51 = 0 and 51A = -100. A result of exactly zero clears both.
                    Dim RESULTADO_1 As Double = .Item("IMP1").Total - .Item("CRED").Total

                    If RESULTADO_1 > 0 Then

                        .Item("51").Total = RESULTADO_1
                        .Item("51A").Total = 0

                    Else

                        .Item("51").Total = 0
                        .Item("51A").Total = RESULTADO_1

                    End If

                    ' Month-end handling runs only in the last period of the month and only when
                    ' perceptions are positive. It first rebuilds the days worked in the whole
                    ' month.
                    If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                        Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mDiasLaborados As Double = 0

                        ' Days worked are DVIG + SEPD + DPEND + DIAS minus DAUS and the absolute
                        ' value of DINCAP, for this period and for the month's accumulated values.
                        ' Example: 15 + 15 days with 2 absences gives 28.
                        mDiasLaborados += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIAS").Total
                        mDiasLaborados = mDiasLaborados - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                        mDiasLaborados += mCONCEPTOS_ANUALES.Item("DVIG").AcumuladoMensual + mCONCEPTOS_ANUALES.Item("SEPD").AcumuladoMensual + _
                                          mCONCEPTOS_ANUALES.Item("DPEND").AcumuladoMensual + mCONCEPTOS_ANUALES.Item("DIAS").AcumuladoMensual
                        mDiasLaborados = mDiasLaborados - (mCONCEPTOS_ANUALES.Item("DAUS").AcumuladoMensual + _
                                          IIf(mCONCEPTOS_ANUALES.Item("DINCAP").AcumuladoMensual < 0, mCONCEPTOS_ANUALES.Item("DINCAP").AcumuladoMensual * -1, mCONCEPTOS_ANUALES.Item("DINCAP").AcumuladoMensual))

                        ' A negative IMP1 for a worker with Aplica_Dev_ISR moves the positive
                        ' amount into 800, clears 51, and sets 51A to minus the credit prorated by
                        ' days worked. Example: CRED 300 in a 31-day month with 28 days worked
                        ' gives 300 / 31 * 28 ≈ -270.97.
                        If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = .Item("CRED").Total / mDiasMes * mDiasLaborados * -1

                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If
                    End If

                    ' A captured 51 takes its first non-zero capture. If all three are zero, the
                    ' computed value stays.
                    If .Item("51").Capturado Then
                        If Not .Item("51").Cap1 = 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf Not .Item("51").Cap2 = 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf Not .Item("51").Cap3 = 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If

                    ' Unlike 51, this override of 51A needs no Capturado flag: any non-zero
                    ' capture replaces the computed 51A, including values set by the month-end
                    ' branch.
                    If Not .Item("51A").Cap1 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf Not .Item("51A").Cap2 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf Not .Item("51A").Cap3 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projects the month by assuming every remaining period pays the current PGR1. Monthly income
    ''' is PGR1 times the remaining periods plus income already accumulated. Tax and credit for that
    ''' income, less the amounts already accumulated, are then spread evenly over the remaining
    ''' periods, and the net is split into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                    Dim LimiteInferior, CuotaFija, Excedente, ISPT_mensual As Double
                    Dim CreditoSalario As Double
                    Dim SueldoNetoMen As Double
                    ' Remaining periods include the current one. Example: 4 periods in the month
                    ' with the current sequence at 2 gives 3. Values of zero or less are clamped
                    ' to 1, so the later divisions never divide by zero or flip sign.
                    Dim Mescaptura As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    If Mescaptura <= 0 Then
                        Mescaptura = 1
                    End If

                    'Vigentes
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        SueldoNetoMen = .Item("PGR1").Total
                    Else
                        ' Example: PGR1 2500, 3 remaining periods and 2500 accumulated give 2500 *
                        ' 3 + 2500 = 10000.
                        SueldoNetoMen = (.Item("PGR1").Total * Mescaptura) + mCONCEPTOS_ANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    ' Tax and credit are computed only when PGR1's Total is positive. Otherwise
                    ' IMP1, CRED and SUBS are zeroed, so both 51 and 51A end up as 0.
                    If .Item("PGR1").Total > 0 Then
                        Dim OBJTABLA113 As CLS_TABLAS_IMPUESTOS = Nothing
                        Dim OBJTABLA114 As CLS_TABLAS_IMPUESTOS = Nothing
                        Dim obj115 As CLS_TABLAS_IMPUESTOS = Nothing

                        OBJTABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoNetoMen)
                        OBJTABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoNetoMen)
                        obj115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoNetoMen)

                        'Calculo del Impuesto Mensual

                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            LimiteInferior = OBJTABLA113.LimiteInferior
                            CuotaFija = OBJTABLA113.CuotaFija
                            Excedente = OBJTABLA113.Excedente / 100
                            ISPT_mensual = ((SueldoNetoMen - LimiteInferior) * Excedente) + CuotaFija
                            ' Example: a monthly tax of 900 with 200 already recorded gives 700,
                            ' before the division by the remaining periods.
                            .Item("IMP1").Total = ISPT_mensual - mCONCEPTOS_ANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        'Calculo del Credito al salario
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            CreditoSalario = obj115.CuotaFija
                            .Item("CRED").Total = CreditoSalario - mCONCEPTOS_ANUALES.Item("CRED").AcumuladoMensual
                        End If

                        ' Captured IMP1 and CRED are divided by the remaining periods too.
                        ' Example: 700 / 3 ≈ 233.33.
                        .Item("IMP1").Total = .Item("IMP1").Total / Mescaptura

                        .Item("CRED").Total = .Item("CRED").Total / Mescaptura

                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If

                    Dim RESULTADO_1 As Double = .Item("IMP1").Total - .Item("CRED").Total
                    If RESULTADO_1 > 0 Then
                        .Item("51").Total = RESULTADO_1
                        .Item("51A").Total = 0

                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = RESULTADO_1
                    End If

                    ' A captured 51 wins and clears 51A. The 51A check runs afterwards, so if both
                    ' are captured, 51A wins and 51 is set to 0.
                    If .Item("51").Capturado Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado Then
                        .Item("51A").Total = .Item("51A").Cap1
                        .Item("51").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands the calculation to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing Operacion
    ''' through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same tax-and-credit path as the later-period branch of d_51_ISPT_, on PGR1 alone
    ''' (current plus month-accumulated, PSGR excluded). There is no day scaling, no capture
    ''' override and no month-end handling, and the net is split into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                    Dim LimiteInferior, CuotaFija, Excedente, ISPT_mensual As Double

                    Dim SueldoNetoMen As Double

                    SueldoNetoMen = .Item("PGR1").Total + mCONCEPTOS_ANUALES.Item("PGR1").AcumuladoMensual


                    Dim obj113 As CLS_TABLAS_IMPUESTOS = Nothing
                    Dim obj114 As CLS_TABLAS_IMPUESTOS = Nothing
                    Dim obj115 As CLS_TABLAS_IMPUESTOS = Nothing

                    obj113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoNetoMen)
                    obj114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoNetoMen)
                    obj115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoNetoMen)

                    LimiteInferior = obj113.LimiteInferior
                    CuotaFija = obj113.CuotaFija
                    Excedente = obj113.Excedente / 100
                    ISPT_mensual = ((SueldoNetoMen - LimiteInferior) * Excedente) + CuotaFija

                    ' IMP1 here is month-to-date tax minus tax already recorded, so it can be
                    ' negative. A negative IMP1 flows into 51A through the split below.
                    .Item("IMP1").Total = ISPT_mensual - mCONCEPTOS_ANUALES.Item("IMP1").AcumuladoMensual

                    .Item("SUBS").Total = 0
                    .Item("SUBN").Total = 0

                    'Credito al salario
                    Dim CALCULO_CREDITO As Double

                    CALCULO_CREDITO = obj115.CuotaFija

                    .Item("CRED").Total = CALCULO_CREDITO - mCONCEPTOS_ANUALES.Item("CRED").AcumuladoMensual


                    ' Example: IMP1 150 and CRED 180 give 51 = 0 and 51A = -30.
                    Dim RESULTADO_1 As Double = .Item("IMP1").Total - .Item("CRED").Total

                    If RESULTADO_1 > 0 Then
                        .Item("51").Total = RESULTADO_1
                        .Item("51A").Total = 0

                    Else

                        .Item("51").Total = 0
                        .Item("51A").Total = RESULTADO_1

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ESPECIAL_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills 51B for Reglamento 86 payments 30, 21, 03 and 04A, using the same marginal-rate method
    ''' as d_51x_REGLAMENTO_86_PTU_ but with a fixed 30-day base. Captures of 51B, 890Z and 590Z can
    ''' replace or suppress parts of the sum. In a period flagged IsEspecial but not IsEspecial2,
    ''' the regular ISR concepts are cleared.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSueldoMensual As Double
        Dim mSueldoMensual03 As Double
        Dim mGravadoEX31 As Double
        Dim mPorcISR_EX31 As Double
        Dim mPrimaVacGravado As Double
        Dim mIsrCalculoE31 As Double
        Dim mIsrCalculoE03 As Double
        Dim mIsrCalculoE04A As Double
        Dim mDias As Integer
        Dim kGravadoE31 As Double
        Dim kGRavadoE21 As Double
        Dim kGRavado03 As Double
        Dim kGRavadoE04A As Double

        Dim mREFORMA_ISR2012 As New CLS_IMPUESTOS
        Dim mREFORMA_ISR2D18 As New CLS_IMPUESTOS 'ISR sin subsidio
        Dim mREFORMA_ISR2D18_EMPLEADO As New CLS_IMPUESTOS 'ISR sin subsidio al empleo

        Try

            With mCONCEPTOS

                ' The base salary always uses 30 days, whatever the calendar month. Concepts 30,
                ' 21 and 03 also use 30 in their slice, while 04A still multiplies by 30.4.
                mDias = 30
                mSueldoMensual = mTRABAJADOR.SueldoDiario * mDias

                'Calculo del Sueldo Mensual Neto
                mREFORMA_ISR2012.CalculoReglamento113SinSubsEmp_(mSueldoMensual)

                'Gravado Extraordinario 30
                If .Item("30").Reglamento = 86 Then

                    ' When 51B is captured, its Cap1 becomes concept 30's contribution and is
                    ' still added into the final 51B sum.
                    If .Item("51B").Capturado Then
                        kGravadoE31 = .Item("51B").Cap1
                    Else
                        ' Example: 30 total 4000 and EX30 350 give 3650, and 3650 / 365 * 30 = 300
                        ' as the slice.
                        mGravadoEX31 = (.Item("30").Total - .Item("EX30").Total)
                        mPrimaVacGravado = ((mGravadoEX31 / 365) * mDias)
                        mSueldoMensual03 = mSueldoMensual + mPrimaVacGravado

                        'Calculo del Sueldo Mensual + Prima Vacacional Gravado Ext. 30
                        mREFORMA_ISR2D18.CalculoReglamento113SinSubsEmp_(mSueldoMensual03)

                        mIsrCalculoE31 = (mREFORMA_ISR2D18.ISPT - mREFORMA_ISR2012.ISPT)

                        If mPrimaVacGravado <> 0 Then

                            mPorcISR_EX31 = mIsrCalculoE31 / mPrimaVacGravado
                            kGravadoE31 = (mGravadoEX31 * mPorcISR_EX31)

                        Else
                            kGravadoE31 = 0
                        End If

                        ' In the computed path, concept 30's contribution is dropped to zero if
                        ' 890Z or 590Z is captured and either one has a non-zero Cap1.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (Not .Item("890Z").Cap1 = 0 Or Not .Item("590Z").Cap1 = 0) Then
                            kGravadoE31 = 0
                        End If

                    End If

                Else

                    kGravadoE31 = 0

                End If


                'Gravado Extraordinario 21
                If .Item("21").Reglamento = 86 Then

                    ' Concepts 21 and 03 check for a non-zero 51B Cap1, not the Capturado flag.
                    ' When Cap1 is set, their computation is skipped and their contribution stays
                    ' at zero.
                    If Not .Item("51B").Cap1 = 0 Then
                        .Item("51B").Total = .Item("51B").Cap1
                    Else

                        mGravadoEX31 = (.Item("21").Total - .Item("EX21").Total)
                        mPrimaVacGravado = ((mGravadoEX31 / 365) * mDias)
                        mSueldoMensual03 = mSueldoMensual + mPrimaVacGravado

                        'Calculo del Sueldo Mensual + Prima Vacacional Gravado Ext. 21
                        mREFORMA_ISR2D18_EMPLEADO.CalculoReglamento113SinSubsEmp_(mSueldoMensual03)

                        ' Concept 21 uses the _EMPLEADO tax object, computed from the same
                        ' base-plus-slice formula, and compares it with the base tax held in
                        ' mREFORMA_ISR2012.
                        mIsrCalculoE04A = (mREFORMA_ISR2D18_EMPLEADO.ISPT - mREFORMA_ISR2012.ISPT)

                        If mPrimaVacGravado <> 0 Then

                            mPorcISR_EX31 = mIsrCalculoE04A / mPrimaVacGravado
                            kGRavadoE21 = (mGravadoEX31 * mPorcISR_EX31)

                        Else
                            kGRavadoE21 = 0
                        End If
                    End If

                Else

                    kGRavadoE21 = 0

                End If


                'Prima Vacacional Gravado
                'Tipo de ISR 86
                If .Item("03").Reglamento = 86 Then

                    If Not .Item("51B").Cap1 = 0 Then
                        .Item("51B").Total = .Item("51B").Cap1
                    Else

                        mGravadoEX31 = .Item("03").Total
                        mPrimaVacGravado = ((mGravadoEX31 / 365) * mDias)
                        mSueldoMensual03 = mSueldoMensual + mPrimaVacGravado

                        'Calculo del Sueldo Mensual + Prima Vacacional
                        mREFORMA_ISR2D18_EMPLEADO.CalculoReglamento113SinSubsEmp_(mSueldoMensual03)

                        ' Example: a tax difference of 30 on a slice of 300 gives a rate of 0.1,
                        ' so an 03 total of 3650 contributes 365.
                        mIsrCalculoE03 = (mREFORMA_ISR2D18_EMPLEADO.ISPT - mREFORMA_ISR2012.ISPT)

                        If mPrimaVacGravado <> 0 Then

                            mPorcISR_EX31 = mIsrCalculoE03 / mPrimaVacGravado
                            kGRavado03 = (mGravadoEX31 * mPorcISR_EX31)

                        Else
                            kGRavado03 = 0
                        End If
                    End If
                Else

                    kGRavado03 = 0

                End If


                'Prima PTU
                'Tipo de ISR 86
                If .Item("04A").Reglamento = 86 Then

                    ' Concept 04A has no 51B capture check and always computes when its Reglamento
                    ' is 86.
                    mGravadoEX31 = (.Item("04A").Total)
                    mPrimaVacGravado = ((mGravadoEX31 / 365) * 30.4)
                    mSueldoMensual03 = mSueldoMensual + mPrimaVacGravado

                    'Calculo del Sueldo Mensual + Prima Vacacional
                    mREFORMA_ISR2D18_EMPLEADO.CalculoReglamento113SinSubsEmp_(mSueldoMensual03)

                    mIsrCalculoE04A = (mREFORMA_ISR2D18_EMPLEADO.ISPT - mREFORMA_ISR2012.ISPT)

                    If mPrimaVacGravado <> 0 Then

                        mPorcISR_EX31 = mIsrCalculoE04A / mPrimaVacGravado
                        kGRavadoE04A = (mGravadoEX31 * mPorcISR_EX31)

                    Else
                        kGRavadoE04A = 0
                    End If

                Else
                    kGRavadoE04A = 0
                End If


                '***************************
                'Calculo del ISR Retenido
                '***************************
                .Item("51B").Total = kGravadoE31 + kGRavadoE21 + kGRavado03 + kGRavadoE04A

                ' In such a period, 51, 51A, IMP1 and CRED are zeroed after 51B is summed, so only
                ' 51B keeps an ISR amount.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills 51C by applying the tax rate of the monthly salary to PGR3. Example: daily wage 300 in
    ''' a 31-day month gives 9300, and a tax of 930 gives a rate of 0.1, so a PGR3 of 2000 gives
    ''' 200. A non-zero Cap1 bypasses this. When the computed tax is not positive, 51C is left as it
    ''' was.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim kDIAS As Integer
        Dim kSUELDO As Double
        Dim kTASA_ISR As Double = 0
        Dim kIMPUESTO_RETENER As Double

        Dim mREFORMA_ISR2012 As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS
                '------------------------------------------------------------------------
                'CONCEPTO:51C		   	| REGLAMENTO 79 - Tabla ISR vigente 30.5
                '------------------------------------------------------------------------
                If .Item("51C").Cap1 <> 0 Then
                    .Item("51C").Total = .Item("51C").Cap1
                Else

                    'Calculo del Numero de Dias
                    kDIAS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    'Calculo del Sueldo
                    kSUELDO = (mTRABAJADOR.SueldoDiario * kDIAS)

                    ' This uses CalculoReglamento113_, not the SinSubsEmp_ variant used by the
                    ' Reglamento 86 methods, and it only affects 51C.
                    mREFORMA_ISR2012.CalculoReglamento113_(kSUELDO)

                    If mREFORMA_ISR2012.ISPT > 0 Then

                        kTASA_ISR = mREFORMA_ISR2012.ISPT / kSUELDO

                        'Calculo del ISR
                        Dim BaseISR As Double
                        BaseISR = .Item("PGR3").Total

                        kIMPUESTO_RETENER = BaseISR * kTASA_ISR

                        .Item("51C").Total = kIMPUESTO_RETENER

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_CV.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a captured 51D amount into 890Z or 590Z, then clears 51D so the capture is applied
    ''' once. Only Cap1 is considered; Cap2 and Cap3 are wiped without being used.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With .Item("51D")
                    If .Capturado Then
                        If Not .Cap1 = 0 Then
                            ' A negative Cap1 goes to 890Z as a positive amount, for example -1500
                            ' becomes 1500. A positive Cap1 goes to 590Z unchanged, for example
                            ' 700.
                            If .Cap1 < 0 Then
                                mCONCEPTOS("890Z").Total = .Cap1 * -1
                            ElseIf .Cap1 > 0 Then
                                mCONCEPTOS("590Z").Total = .Cap1
                            End If
                        End If
                        ' The reset runs whenever 51D is captured, even with a zero Cap1. Since
                        ' Capturado ends up False, a second call changes nothing.
                        mCONCEPTOS("51D").Cap1 = 0
                        mCONCEPTOS("51D").Cap2 = 0
                        mCONCEPTOS("51D").Cap3 = 0
                        mCONCEPTOS("51D").Total = 0
                        mCONCEPTOS("51D").Exento = 0
                        mCONCEPTOS("51D").Capturado = False
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overrides 51B with its first non-zero capture. When all three captures are zero, Total, such
    ''' as a sum from a Reglamento 86 method, stays as it is.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("51B").Cap1 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf Not .Item("51B").Cap2 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf Not .Item("51B").Cap3 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 51E from a capture or from balance records. A captured 51E takes Cap1, or 0 when Cap1
    ''' is zero. Otherwise each 51E balance adds its installment, capped at what remains. Example:
    ''' Saldo 1000 and Descuento 300 add 300 and leave Saldo 700, while Saldo 200 and Descuento 300
    ''' add 200 and leave Saldo 0.
    ''' </summary>
    Public Function d_51E_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim kSaldo As Double
        Try
            Dim vSaldo As CLS_SALDOS

            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    If Not .Item("51E").Cap1 = 0 Then
                        .Item("51E").Total = .Item("51E").Cap1

                    Else
                        .Item("51E").Total = 0
                    End If
                Else

                    ' Without balance records, 51E's Total is left unchanged. The += adds onto
                    ' whatever Total held before the call.
                    If Not mSALDOS Is Nothing Then
                        For Each vSaldo In mSALDOS
                            If vSaldo.ClaveConcepto = "51E" Then
                                kSaldo = vSaldo.Saldo - vSaldo.Descuento
                                ' Saldo on the concept is overwritten by each matching record, so
                                ' with several 51E records it reflects the last one read.
                                .Item("51E").Total += IIf(kSaldo > 0, vSaldo.Descuento, vSaldo.Saldo)
                                .Item("51E").Saldo = IIf(kSaldo > 0, kSaldo, 0)
                            End If
                        Next
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

End Class
