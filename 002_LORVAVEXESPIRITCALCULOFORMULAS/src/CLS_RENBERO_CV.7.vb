' Payroll formulas that compute income-tax withholding and related adjustment concepts for one
' worker and one period. None of them returns a value: each reads and writes entries of the shared
' concept collection, keyed by concept code. The main path projects the period's income to a
' month, looks up the rate tables, prorates tax, subsidy and credit back to the days worked, and
' splits the net result into concepts 51 and 51A. The regulation-86 and regulation-79 methods tax
' extra income at a rate derived from the worker's monthly salary, and most of the remaining
' methods only let a manually captured amount replace a concept's total. Several methods write the
' same concepts (51, 51A, IMP1, CRED, 51B, 51C, 51D, 51E), so the order in which they are called
' decides the final values. Every method catches its own exceptions and shows them in a message
' box instead of passing them to the caller.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the period's tax (IMP1), subsidy (SUBS, SUBN), credit (CRED) and net tax (51 or
    ''' 51A) from concept PGR1 and the days worked. It is Overridable, so a derived formula class
    ''' can replace it. The results exist only as concept totals and are not returned.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Mejorado 13/05/2013'
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim DT_CONCEPTOS As DataTable
        Dim LimInfT11, CuotaEmpT11, LimInfA, CuotaA, ExcedenteA, ISPeriodoAnual, ISPMensual, LimInfSUBS, CuotaEmpSUBS, ExcedenteSUBS, SUBSS, ISPT, CaidaSubs, CREDITO, SubsDifMesAnt As Double

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO


            'Days ISPT 
            Dim DIAS_ As Double = gPARAMS02.DiasProyecta
            DIAS_ = 30.4166


            ' Days worked are the totals of DNOM and DPEND. The same sum later turns each monthly
            ' amount back into a period amount, so every period concept below scales with it.
            Dim DIAS_LABORADOS As Double = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
            ' Projects the period's income to a month. For example, 7,000 over 14 days is 500
            ' a day, times 30.4166 gives 15,208.30. With zero days worked, the projection is
            ' set to 0 before the table lookups.
            Dim PercepcionesMensual As Double = (CONCEPTOS("PGR1").Total / (DIAS_LABORADOS)) * DIAS_

            ' A captured amount replaces the computed income, checked in the order Cap1, Cap2,
            ' Cap3, with the first nonzero one winning. It is written back into PGR1.Total, so any
            ' later code that reads PGR1 sees the captured figure. Unlike IMP1 and 51 below, this
            ' check does not look at the Capturado flag.
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                PercepcionesMensual = (CONCEPTOS("PGR1").Total / (DIAS_LABORADOS)) * DIAS_
            ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                PercepcionesMensual = (CONCEPTOS("PGR1").Total / (DIAS_LABORADOS)) * DIAS_
            ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                PercepcionesMensual = (CONCEPTOS("PGR1").Total / (DIAS_LABORADOS)) * DIAS_
            End If
            If DIAS_LABORADOS = 0 Then PercepcionesMensual = 0

            'Obtener las tablas del calculo
            'Art 113 Ingresos por salarios
            Dim TabImpT11 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PercepcionesMensual)
            'Art 114 - SUBSIDIO
            Dim TabSubsT11 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PercepcionesMensual)
            'Art 115 Crédito al salario
            Dim TabCreditoT11 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PercepcionesMensual)

            'Aplicar tabla mensual 
            LimInfT11 = TabImpT11.LimiteInferior
            ' The three tables are looked up with the projected monthly income, and each returns
            ' the row whose fields feed the formulas below. Excedente is stored as a percentage,
            ' so it is divided by 100 before use.
            CuotaEmpT11 = TabImpT11.CuotaFija
            ExcedenteA = TabImpT11.Excedente / 100
            ' Monthly tax is the income above the row's lower limit times the rate, plus the fixed
            ' fee. With an example row of limit 10,000, rate 20 and fee 1,000, an income of
            ' 15,208.30 gives 5,208.30 x 0.20 + 1,000 = 2,041.66. Over 14 days that becomes
            ' 2,041.66 / 30.4166 x 14, about 939.73.
            ISPMensual = ((PercepcionesMensual - LimInfT11) * ExcedenteA) + CuotaEmpT11

            'ISPT PERIODO =49
            CONCEPTOS("IMP1").Total = (ISPMensual / DIAS_) * DIAS_LABORADOS

            ' The captured override for IMP1 applies only when Capturado is set. When none of the
            ' three Cap fields is nonzero, the computed total stays.
            If CONCEPTOS("IMP1").Capturado = True Then
                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                End If
            End If

            'Aplicar tabla subsidio
            LimInfSUBS = TabSubsT11.LimiteInferior
            CuotaEmpSUBS = TabSubsT11.CuotaFija
            ExcedenteSUBS = TabSubsT11.Excedente / 100
            ' The subsidy multiplies by ExcedenteA, the rate from the tax table, as well as by the
            ' subsidy row's own rate. The result is then scaled by gPARAMS02.FactorSubcidio.
            SUBSS = (((PercepcionesMensual - LimInfSUBS) * ExcedenteA * ExcedenteSUBS) + CuotaEmpSUBS) * gPARAMS02.FactorSubcidio

            'Subsidio PERIODO =>83 
            CONCEPTOS("SUBS").Total = (SUBSS / DIAS_) * DIAS_LABORADOS
            ' SUBN holds the part of the subsidy that the factor removed, prorated the same way.
            ' With an unscaled amount of 300 and a factor of 0.8, SUBS is based on 240 and SUBN on
            ' 60. A factor of 1 leaves SUBN at 0.
            CONCEPTOS("SUBN").Total = (((PercepcionesMensual - LimInfSUBS) * ExcedenteA * ExcedenteSUBS) + CuotaEmpSUBS - SUBSS) / DIAS_ * DIAS_LABORADOS

            'CreditoMensual 
            CREDITO = TabCreditoT11.CuotaFija

            'Credito PERIODO= 113
            CONCEPTOS("CRED").Total = (CREDITO / DIAS_) * DIAS_LABORADOS

            ' CRED is the table's fixed amount prorated by days, and a nonzero Cap value replaces
            ' it with no Capturado check. Because the net tax below reads CRED.Total, the override
            ' changes 51 and 51A as well.
            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If


            'ISR DEL PERIODO 
            ISPT = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)

            ' A positive net goes to 51 and anything else goes to 51A, so a net of exactly zero
            ' leaves both at 0. For example, IMP1 939.73 with SUBS 200 and CRED 1,000 gives
            ' -260.27, which is stored as a negative value in 51A.
            If ISPT > 0 Then
                CONCEPTOS("51").Total = ISPT
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = ISPT
            End If

            ' Overriding 51 here does not revisit 51A, so a captured 51 can coexist with a nonzero
            ' computed 51A.
            If CONCEPTOS("51").Capturado = True Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If

            ' 51A accepts a nonzero Cap value without checking Capturado, and that value replaces
            ' the computed negative amount.
            If CONCEPTOS("51A").Cap1 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
            ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
            End If

        Catch ex As System.Exception
            ' The error is only displayed. Totals already written before the failure stay in the
            ' collection, so the concepts can be left partly updated.
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For each concept marked with Reglamento 86, the tax on the extra income is found by taxing
    ''' the base salary with and without a 30-day share of that income. The difference, divided by
    ''' the share, gives a rate that is applied to the whole taxable amount. The four results are
    ''' summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Isc As New CLS_IMPUESTOS
        Dim IMP_CALCULADO_BASE_PTU_ As New CLS_IMPUESTOS
        Dim Iv As New CLS_IMPUESTOS
        Try
            Dim mCLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim BASE_GRAVABLE_ANUAL_PRIMA_ As Double = 0
            Dim BASE_GRAVABLE_ANUAL_P136 As Double = 0
            Dim PRIMA_DOMINICAL_ANUAL_P142 As Double = 0
            Dim PTU_ANUAL_P129 As Double = 0
            Dim BASECOMPARA As Double = 0
            Dim ISCALCULADO_BASE_ As Double = 0
            Dim DIFERENCIA_ISR_ As Double = 0
            Dim TASA_DIFERENCIA_ISR_ As Double = 0
            Dim BASE_GRAVABLE_ As Double = 0
            Dim ISR_X_INDEMNIZACION_P53 As Double = 0
            Dim ISR_X_PTU_P129 As Double = 0
            Dim ISR_X_PRIMA_DOMINICAL_P142_ As Double = 0
            Dim DIAS_DEL_MES_ As Integer = 0
            Dim SDI_ANUAL_ As Double = 0
            Dim ISR_X_DIAS_EXTRAS_P081_P082_ As Double = 0

            ISR_X_DIAS_EXTRAS_P081_P082_ = 0
            ISR_X_PTU_P129 = 0
            ISR_X_PRIMA_DOMINICAL_P142_ = 0
            DIAS_DEL_MES_ = 30
            ' The base is the daily salary times a fixed 30 days. Every branch compares its own
            ' tax against the tax on this base.
            SDI_ANUAL_ = (mTRABAJADOR.SueldoDiario * DIAS_DEL_MES_)
            ' Isc keeps the tax on the base salary alone, and every branch subtracts its ISPT as
            ' the baseline.
            Isc.CalculoReglamento113SinSubsEmp_(SDI_ANUAL_)

            '*********************************************************************    ISR PTU
            'CALCULAR I.S.R. POR LA PTU,
            If mCLS_CONCEPTOS("30").Reglamento = 86 Then
                If mCLS_CONCEPTOS("51B").Capturado = True Then
                    ISR_X_PTU_P129 = mCLS_CONCEPTOS("51B").Cap1
                Else
                    'ISR POR PTU
                    BASE_GRAVABLE_ANUAL_P136 = mCLS_CONCEPTOS("30").Total - mCLS_CONCEPTOS("EX30").Total
                    ' Example: daily salary 500 gives a base of 15,000. A taxable profit share of
                    ' 36,500 gives 36,500 / 365 x 30 = 3,000. If tax on 18,000 exceeds tax on
                    ' 15,000 by 660, the rate is 0.22, and the tax becomes 36,500 x 0.22 = 8,030.
                    PTU_ANUAL_P129 = (BASE_GRAVABLE_ANUAL_P136 / 365) * DIAS_DEL_MES_
                    BASECOMPARA = SDI_ANUAL_ + PTU_ANUAL_P129
                    IMP_CALCULADO_BASE_PTU_.CalculoReglamento113SinSubsEmp_(BASECOMPARA)
                    DIFERENCIA_ISR_ = IMP_CALCULADO_BASE_PTU_.ISPT - Isc.ISPT
                    ' When the 30-day share is zero, no rate can be derived, so the division is
                    ' skipped and this part of the tax is 0.
                    If PTU_ANUAL_P129 <> 0 Then
                        TASA_DIFERENCIA_ISR_ = DIFERENCIA_ISR_ / PTU_ANUAL_P129
                        ISR_X_PTU_P129 = BASE_GRAVABLE_ANUAL_P136 * TASA_DIFERENCIA_ISR_
                    Else
                        ISR_X_PTU_P129 = 0
                    End If
                    'BALOTA INADVERTIDAS
                    If (mCLS_CONCEPTOS("890Z").Capturado = True Or mCLS_CONCEPTOS("590Z").Capturado = True) And (mCLS_CONCEPTOS("890Z").Cap1 <> 0 Or mCLS_CONCEPTOS("590Z").Cap1 <> 0) Then
                        ISR_X_PTU_P129 = 0
                    End If
                End If
            Else
                ISR_X_PTU_P129 = 0
            End If


            'CALCULAR I.S.R. POR LA INDEMNIZACION,
            'es aparte del reglamento 79
            If mCLS_CONCEPTOS("08A").Reglamento = 86 Then
                ' Severance uses the full 08A total, with no exempt part subtracted, unlike profit
                ' sharing and Sunday premium.
                Dim INDEMNIZACION_ As Double = mCLS_CONCEPTOS("08A").Total
                Dim INDEMNIZACIONANUAL_ As Double = INDEMNIZACION_ / 365 * DIAS_DEL_MES_
                Dim BaseIndemniza As Double = SDI_ANUAL_ + INDEMNIZACIONANUAL_

                ' Iv is reused for severance, Sunday premium and extra days. Each branch reads
                ' Iv.ISPT right after its own call, before the next branch changes the base.
                Iv.CalculoReglamento113SinSubsEmp_(BaseIndemniza)
                DIFERENCIA_ISR_ = Iv.ISPT - Isc.ISPT

                If INDEMNIZACIONANUAL_ <> 0 Then
                    TASA_DIFERENCIA_ISR_ = DIFERENCIA_ISR_ / INDEMNIZACIONANUAL_

                    ISR_X_INDEMNIZACION_P53 = INDEMNIZACION_ * TASA_DIFERENCIA_ISR_
                Else
                    ISR_X_INDEMNIZACION_P53 = 0
                End If

            Else
                ISR_X_INDEMNIZACION_P53 = 0
            End If

            '*********************************************************************    ISR PRIMA DOMINICAL
            'CALCULAR I.S.R. POR LA prima dominical,
            If mCLS_CONCEPTOS("21").Reglamento = 86 Then
                ' Sunday premium is taxed on 21 minus its exempt concept EX21, and otherwise
                ' follows the same rate derivation as profit sharing.
                PRIMA_DOMINICAL_ANUAL_P142 = mCLS_CONCEPTOS("21").Total - mCLS_CONCEPTOS("EX21").Total
                Dim PRIMADOMINICALANUAL_ As Double = PRIMA_DOMINICAL_ANUAL_P142 / 365 * DIAS_DEL_MES_
                Dim BaseIndemniza As Double = SDI_ANUAL_ + PRIMADOMINICALANUAL_

                Iv.CalculoReglamento113SinSubsEmp_(BaseIndemniza)
                DIFERENCIA_ISR_ = Iv.ISPT - Isc.ISPT
                'SI ES PRIMA DOM SACA EL +
                If PRIMADOMINICALANUAL_ <> 0 Then
                    TASA_DIFERENCIA_ISR_ = DIFERENCIA_ISR_ / PRIMADOMINICALANUAL_
                    ISR_X_PRIMA_DOMINICAL_P142_ = PRIMA_DOMINICAL_ANUAL_P142 * TASA_DIFERENCIA_ISR_
                Else
                    ISR_X_PRIMA_DOMINICAL_P142_ = 0
                End If
            Else
                ISR_X_PRIMA_DOMINICAL_P142_ = 0
            End If

            '*********************************************************************    ISR DIAS EXTRAS
            'CALCULAR I.S.R. POR LOS DIAS EXTRAS,
            If mCLS_CONCEPTOS("29").Reglamento = 86 Then
                ' Extra days use the full 29 total with no exempt part subtracted.
                Dim DIAS_EXTRAS_ANUAL_P015 As Double = mCLS_CONCEPTOS("29").Total
                Dim DIAS_EXTRAS_ANUAL_ As Double = DIAS_EXTRAS_ANUAL_P015 / 365 * DIAS_DEL_MES_
                Dim BaseIndemniza As Double = SDI_ANUAL_ + DIAS_EXTRAS_ANUAL_

                Iv.CalculoReglamento113SinSubsEmp_(BaseIndemniza)
                DIFERENCIA_ISR_ = Iv.ISPT - Isc.ISPT
                If DIAS_EXTRAS_ANUAL_ <> 0 Then
                    TASA_DIFERENCIA_ISR_ = DIFERENCIA_ISR_ / DIAS_EXTRAS_ANUAL_
                    ISR_X_DIAS_EXTRAS_P081_P082_ = DIAS_EXTRAS_ANUAL_P015 * TASA_DIFERENCIA_ISR_
                Else
                    ISR_X_DIAS_EXTRAS_P081_P082_ = 0
                End If
            Else
                ISR_X_DIAS_EXTRAS_P081_P082_ = 0
            End If

            'SI ES MANVIAL 51B CAPTURADO
            If mCLS_CONCEPTOS("51B").Capturado = True Then
                ' A captured 51B replaces the whole sum with Cap1, so the four computed parts
                ' above have no effect in that case.
                mCLS_CONCEPTOS("51B").Total = mCLS_CONCEPTOS("51B").Cap1
            Else
                'SUMA DE I.S.R.
                mCLS_CONCEPTOS("51B").Total = ISR_X_PTU_P129 + ISR_X_PRIMA_DOMINICAL_P142_ + ISR_X_DIAS_EXTRAS_P081_P082_ + ISR_X_INDEMNIZACION_P53
                'saldo negativo
                If mCLS_CONCEPTOS("51B").Total < 0 Then mCLS_CONCEPTOS("51B").Total = 0
            End If

            '20110407
            'si es con ajuste anual
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                ' In a period flagged IsEspecial but not IsEspecial2, the regular tax concepts are
                ' cleared. For this to hold, the method must run after d_51_ISPT_SA_, which writes
                ' these same four concepts.
                mCLS_CONCEPTOS("51A").Total = 0
                mCLS_CONCEPTOS("51").Total = 0
                mCLS_CONCEPTOS("IMP1").Total = 0
                mCLS_CONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_RENBERO_CV.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes the PGR3 amount at the ratio of tax to salary for a full calendar month. A positive
    ''' result goes into 51C, and a negative one becomes a positive amount in concept 800.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Isc As New CLS_IMPUESTOS
        Try
            Dim DIAS_DEL_MES_ As Integer = 0
            Dim SDI_MENSUAL_ As Double = 0
            Dim IMPUESTO_DIARIO_ As Double = 0
            Dim INDEMNIZACION_ As Double = 0
            'CALCULAR I.S.R. POR LA INDEMNIZACION,

            'SI ES ANUALA Y SE ESTA CCALCULANDO EL MES ANTERIOR
            Dim mCLS_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51C")

            ' A captured 51C takes the first nonzero Cap value, or 0 if all are zero, and the
            ' method exits without computing anything.
            If mCLS_CONCEPTO.Capturado = True Then
                If mCLS_CONCEPTO.Cap1 <> 0 Then
                    mCLS_CONCEPTO.Total = mCLS_CONCEPTO.Cap1
                ElseIf mCLS_CONCEPTO.Cap2 <> 0 Then
                    mCLS_CONCEPTO.Total = mCLS_CONCEPTO.Cap2
                ElseIf mCLS_CONCEPTO.Cap3 <> 0 Then
                    mCLS_CONCEPTO.Total = mCLS_CONCEPTO.Cap3
                Else
                    mCLS_CONCEPTO.Total = 0
                End If
                Exit Function
            End If


            Dim ISR_DIARIO_ As Double = 0

            ' The month length comes from the period's start date, so a period starting in
            ' February 2024 uses 29 days. A daily salary of 400 then gives 11,600.
            DIAS_DEL_MES_ = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SDI_MENSUAL_ = (mTRABAJADOR.SueldoDiario * DIAS_DEL_MES_)
            Isc.CalculoReglamento113SinSubsEmp_(SDI_MENSUAL_)

            ' This value is a ratio of tax to monthly salary, not an amount. If the salary is
            ' 12,000 and its tax is 1,200, the ratio is 0.10, and a PGR3 of 50,000 yields 5,000.
            IMPUESTO_DIARIO_ = Isc.ISPT / SDI_MENSUAL_
            INDEMNIZACION_ = mCONCEPTOS("PGR3").Total
            ISR_DIARIO_ = INDEMNIZACION_ * IMPUESTO_DIARIO_

            ' A negative result is moved into 800 with its sign flipped, and 51C is set to 0, so
            ' the same amount never sits in both concepts.
            If ISR_DIARIO_ < 0 Then
                mCONCEPTOS("800").Total = ISR_DIARIO_ * (-1)
                mCLS_CONCEPTO.Total = 0
            Else
                mCLS_CONCEPTO.Total = ISR_DIARIO_
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a captured 51D amount into concept 890Z or 590Z and then resets 51D completely.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCLS_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mCLS_CONCEPTO.Capturado = True Then
                If mCLS_CONCEPTO.Cap1 <> 0 Then
                    ' A negative Cap1 is stored as a positive amount in 890Z, and a positive Cap1
                    ' goes to 590Z unchanged. When Cap1 is zero, neither concept is touched.
                    If mCLS_CONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mCLS_CONCEPTO.Cap1 * (-1)
                    ElseIf mCLS_CONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mCLS_CONCEPTO.Cap1
                    End If
                End If

                ' Clearing the Cap fields and the Capturado flag makes this a one-time conversion.
                ' A second call, or a later d_51D_ISR_AJUSTE_ANUAL_, finds 51D not captured and
                ' leaves it at 0.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a nonzero Cap value changes 51B, taken in the order Cap1, Cap2, Cap3, with no Capturado
    ''' check. When all are zero, the total already in 51B is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51B").Cap1 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            ElseIf CONCEPTOS("51B").Cap2 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap2
            ElseIf CONCEPTOS("51B").Cap3 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap3
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills 51C either from a manual capture or from the worker's outstanding 51C balances. For
    ''' each balance it takes the period discount without ever going past what is still owed.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim SALDO_POS As CLS_SALDOS
            Dim AbonoNeg As Double

            ' When 51C is captured, only Cap1 is honoured, and a zero Cap1 sets the total to 0.
            If mCONCEPTOS("51C").Capturado = True Then 'Capturado Manualmente 
                If mCONCEPTOS("51C").Cap1 <> 0 Then 'if variable
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If 'if
            Else 'Calculado por sistema 
                If Not (mSALDOS Is Nothing) Then
                    For Each SALDO_POS In mSALDOS

                        If SALDO_POS.ClaveConcepto = "51C" Then
                            ' Example: a balance of 1,000 with a discount of 300 takes 300 and
                            ' keeps 700 pending. A balance of 200 with a discount of 300 takes
                            ' only 200 and keeps nothing.
                            AbonoNeg = SALDO_POS.Saldo - SALDO_POS.Descuento
                            ' The amount is added to the existing 51C total rather than assigned,
                            ' so whatever total the concept already holds is included in the
                            ' result.
                            mCONCEPTOS("51C").Total += IIf(AbonoNeg > 0, SALDO_POS.Descuento, SALDO_POS.Saldo)
                            ' Added for each matching record, so with several 51C
                            ' balances every remainder is kept.
                            mCONCEPTOS("51C").Saldo += IIf(AbonoNeg > 0, AbonoNeg, 0)
                        End If 'if concepto 
                    Next 'for each
                End If 'saldos nothing
            End If 'else

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lets a nonzero Cap value replace 51E, checked in the order Cap1, Cap2, Cap3, without looking
    ''' at Capturado. Otherwise the existing total stays.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51E").Cap1 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            ElseIf CONCEPTOS("51E").Cap2 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap2
            ElseIf CONCEPTOS("51E").Cap3 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap3
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When 51B is captured, its total is set from Cap1 only, so a zero Cap1 yields 0 and Cap2 and
    ''' Cap3 are ignored. The method writes the same concept as d_51B_AJUSTE_ISPT_ and
    ''' d_51x_REGLAMENTO_86_, so whichever runs last decides the total.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51B").Capturado = True Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            End If

            ' Exento and Gravado are cleared whether or not the amount was captured.
            CONCEPTOS("51B").Exento = 0
            CONCEPTOS("51B").Gravado = 0

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule for 51C: Cap1 becomes the total when captured, and Exento and Gravado
    ''' are cleared. It shares 51C with d_51C_AJUSTE_CREDITO_ and d_51xx_REGLAMENTO_79_.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51C").Capturado = True Then
                CONCEPTOS("51C").Total = CONCEPTOS("51C").Cap1
            End If

            CONCEPTOS("51C").Exento = 0
            CONCEPTOS("51C").Gravado = 0

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule for 51D. When d_51D_AjusteAnualIspt has already run, Capturado is
    ''' false here and the total is left alone.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51D").Capturado = True Then
                CONCEPTOS("51D").Total = CONCEPTOS("51D").Cap1
            End If

            CONCEPTOS("51D").Exento = 0
            CONCEPTOS("51D").Gravado = 0

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same capture-only rule for 51E, which d_51E_ComplementoSubsidioEmpleo also writes.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51E").Capturado = True Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            End If

            CONCEPTOS("51E").Exento = 0
            CONCEPTOS("51E").Gravado = 0

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51G to a flat 10 percent of 01A, with no capture check, so any earlier 51G total is
    ''' replaced.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim DT_CONCEPTOS As DataTable
        Dim VALOR1, VALOR2, VALOR3, VALOR4, VALOR5, VALOR6, VALOR7, VALOR8, VALOR9, VALOR10, VALOR11, ISRAnual, ISRPeriodo As Double
        Dim IMSS, _30, _30A, _30C, _09, _54B, _54C, _55B, _55C, _56B, _56C, LimInfT11, CuotaEmpT11, LimInfT12, CuotaEmpT12 As Double
        Dim LimInfT13, CuotaEmpT13, DiasPeriodoIMSS, Excedente, BASEIMSS As Double
        Dim TabImpT11, TabCreditoT11, TabSubsT11 As CLS_TABLAS_IMPUESTOS
        Dim ISPT As Double

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            ANUALES = mANUALES

            Dim Base_Honorarios As Double = CONCEPTOS("01A").Total
            ' Example: 01A of 20,000 gives 2,000 in 51G.
            Dim ISR_Honorarios As Double = Base_Honorarios * 0.1

            CONCEPTOS("51G").Total = ISR_Honorarios

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule for 51H: Cap1 when captured, and Exento and Gravado are always
    ''' cleared.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51H").Capturado = True Then
                CONCEPTOS("51H").Total = CONCEPTOS("51H").Cap1
            End If

            CONCEPTOS("51H").Exento = 0
            CONCEPTOS("51H").Gravado = 0

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule for 51I: Cap1 when captured, and Exento and Gravado are always
    ''' cleared.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51I").Capturado = True Then
                CONCEPTOS("51I").Total = CONCEPTOS("51I").Cap1
            End If

            CONCEPTOS("51I").Exento = 0
            CONCEPTOS("51I").Gravado = 0

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Without a capture, 51J is 16 percent of 01A stored as a negative amount. A captured Cap1 is
    ''' used exactly as entered, sign included.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51J").Capturado = True Then
                CONCEPTOS("51J").Total = CONCEPTOS("51J").Cap1
            Else
                ' Example: 01A of 20,000 gives 51J = -3,200.
                CONCEPTOS("51J").Total = CONCEPTOS("01A").Total * 0.16 * -1
            End If


            CONCEPTOS("51J").Exento = 0
            CONCEPTOS("51J").Gravado = 0

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 51F is two thirds of 51J with the sign flipped, so it depends on 51J's
    ''' current total. If 51J has not been computed yet, the value left in it from before is used.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51F").Capturado = True Then
                CONCEPTOS("51F").Total = CONCEPTOS("51F").Cap1
            Else
                ' Example: 51J of -3,200 gives 51F = 3,200 / 3 x 2, about 2,133.33.
                CONCEPTOS("51F").Total = CONCEPTOS("51J").Total / 3 * 2 * -1
            End If

            CONCEPTOS("51F").Exento = 0
            CONCEPTOS("51F").Gravado = 0

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
