' Calculates payroll deduction concepts for one worker and one period by reading and writing
' entries in a concept collection keyed by code strings such as PGR1, IMP1, 51 and 51A through
' 51J. Many methods let a manually entered Cap1, Cap2 or Cap3 value replace the computed Total,
' and several also clear Exento and Gravado. The longer methods build a monthly base from salary
' or period concepts, take bracket rows (lower limit, fixed fee, percent of the excess) from
' CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS, and scale the results back to the period. Some methods
' read totals that others write: 51F is derived from 51J's Total, so the 51J method must run
' first. Every method catches its own exceptions and shows them in a message box instead of
' raising them to the caller.
Imports LORVAVEX.ESPIRIT.CFDI
Imports LORVAVEX.ESPIRIT.CFDI.CFDI_V33
Imports System.Math
Imports MINETRA.SISTEMA.CLS_MANEJADOR_FORMULAS.MOD_CONEXIONES
Imports MINETRA.SISTEMA.CLS_MANEJADOR_FORMULAS.CLS_PARAMS

Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

    ''' <summary>
    ''' Hands the whole calculation to CalculaISRNominaIncisoCMixto with the same arguments,
    ''' including the annual collection and the Operacion string. Any exception from that call is
    ''' shown under this method's name and is not passed on.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projects the period's PGR1 to a month, runs three bracket lookups on that monthly figure,
    ''' scales each result back to the days worked, and nets them into 51 or 51A. For example, a
    ''' PGR1 of 3,000 with DNOM 15 and DPEND 0 gives 3,000 / 15 * 30.4166 = 6,083.32 for the month.
    ''' Each monthly result is then multiplied by 15 / 30.4166 to bring it back to the period.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO2 As CLS_PERIODO
        Try

            mTRABAJADOR2 = mTRABAJADOR
            mCONCEPTOS2 = mCONCEPTOS
            mPERIODO2 = mPERIODO

            Dim Dias As Double = gPARAMS02.DiasProyecta
            ' Dias is the divisor for every conversion below, both from period to month and from
            ' month back to period.
            Dias = 30.4166

            ' If DNOM plus DPEND is zero, the Double divisions below do not throw. SueldoMensual
            ' is then taken as zero, so the prorated totals are zero.
            Dim DiasTrabajados As Double = mCONCEPTOS2("DNOM").Total + mCONCEPTOS2("DPEND").Total


            ' This first monthly figure uses PGR1's current total. It is recomputed only when a
            ' captured value replaces that total.
            Dim SueldoMensual As Double = mCONCEPTOS2("PGR1").Total / DiasTrabajados * Dias
            ' Cap1, Cap2 and Cap3 are tried in that order, and no Capturado check is made. The
            ' first nonzero field overwrites PGR1's Total in the collection itself, so the change
            ' lasts beyond this calculation. For example, Cap1 0 and Cap2 5,000 make PGR1 5,000,
            ' and the monthly figure is then derived from 5,000.
            If mCONCEPTOS2("PGR1").Cap1 <> 0 Then
                mCONCEPTOS2("PGR1").Total() = mCONCEPTOS2("PGR1").Cap1
                SueldoMensual = mCONCEPTOS2("PGR1").Total / DiasTrabajados * Dias
            ElseIf mCONCEPTOS2("PGR1").Cap2 <> 0 Then
                mCONCEPTOS2("PGR1").Total() = mCONCEPTOS2("PGR1").Cap2
                SueldoMensual = mCONCEPTOS2("PGR1").Total / DiasTrabajados * Dias
            ElseIf mCONCEPTOS2("PGR1").Cap3 <> 0 Then
                mCONCEPTOS2("PGR1").Total() = mCONCEPTOS2("PGR1").Cap3
                SueldoMensual = mCONCEPTOS2("PGR1").Total / DiasTrabajados * Dias
            End If
            ' Without this reset, a zero-day period would carry Infinity or NaN from the Double
            ' divisions above into the table lookups.
            If DiasTrabajados = 0 Then SueldoMensual = 0

            Dim TI As CLS_TABLAS_IMPUESTOS
            Dim TS As CLS_TABLAS_IMPUESTOS
            Dim TC As CLS_TABLAS_IMPUESTOS

            ' All three lookups receive the same monthly figure. The returned rows feed the IMP1
            ' step, the SUBS/SUBN step and the CRED step, in that order.
            TI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoMensual)
            TS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoMensual)
            TC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoMensual)

            'ISPT
            Dim LIi As Double = TI.LimiteInferior
            Dim CFi As Double = TI.CuotaFija
            Dim PEi As Double = TI.Excedente / 100
            ' Bracket formula: the amount above the row's lower limit, times its percent, plus its
            ' fixed fee. For example, a month of 6,083.32 with lower limit 5,000, percent 10 and
            ' fee 300 gives 1,083.32 * 0.10 + 300 = 408.33.
            Dim IMP1i As Double = (SueldoMensual - LIi) * PEi + CFi
            ' Continuing the example, 408.33 / 30.4166 * 15 = 201.37 for a 15-day period.
            mCONCEPTOS2("IMP1").Total = IMP1i / Dias * DiasTrabajados 'Mensualizamos el sueldo

            ' A captured IMP1 replaces the computed amount with its first nonzero Cap field. If
            ' all three fields are zero, the computed amount stays.
            If mCONCEPTOS2("IMP1").Capturado Then
                If mCONCEPTOS2("IMP1").Cap1 <> 0 Then
                    mCONCEPTOS2("IMP1").Total() = mCONCEPTOS2("IMP1").Cap1
                ElseIf mCONCEPTOS2("IMP1").Cap2 <> 0 Then
                    mCONCEPTOS2("IMP1").Total() = mCONCEPTOS2("IMP1").Cap2
                ElseIf mCONCEPTOS2("IMP1").Cap3 <> 0 Then
                    mCONCEPTOS2("IMP1").Total() = mCONCEPTOS2("IMP1").Cap3
                End If
            End If

            'SUBSIDIO
            Dim LIs As Double = TS.LimiteInferior
            Dim CFs As Double = TS.CuotaFija
            Dim PEs As Double = TS.Excedente / 100


            ' Here the excess over this row's lower limit is multiplied by both the IMP1 row's
            ' percent and this row's percent before the fee is added. The sum is then scaled by
            ' gPARAMS02.FactorSubcidio.
            Dim SUBS1 As Double = ((SueldoMensual - LIs) * PEi * PEs + CFs) * gPARAMS02.FactorSubcidio


            mCONCEPTOS2("SUBS").Total() = SUBS1 / Dias * DiasTrabajados 'Mensualizamos el sueldo de Subsidio
            ' SUBN receives the share of the same unscaled amount that the factor removed, so SUBS
            ' plus SUBN equals the unscaled amount prorated to the period. For example, a factor
            ' of 0.8 splits an unscaled 100 into 80 for SUBS and 20 for SUBN before proration.
            mCONCEPTOS2("SUBN").Total() = ((SueldoMensual - LIs) * PEi * PEs + CFs - SUBS1) / Dias * DiasTrabajados 'Mensualizamos el sueldo de Subsidio

            'CREDITO
            Dim CFc As Double = TC.CuotaFija

            ' Only the third row's fixed fee is used; its lower limit and percent play no part.
            mCONCEPTOS2("CRED").Total() = CFc / Dias * DiasTrabajados 'Mensualizamos el sueldo de Credito

            ' CRED's Cap fields override the computed amount without a Capturado check, so any
            ' nonzero Cap field wins.
            If mCONCEPTOS2("CRED").Cap1 <> 0 Then
                mCONCEPTOS2("CRED").Total() = mCONCEPTOS2("CRED").Cap1
            ElseIf mCONCEPTOS2("CRED").Cap2 <> 0 Then
                mCONCEPTOS2("CRED").Total() = mCONCEPTOS2("CRED").Cap2
            ElseIf mCONCEPTOS2("CRED").Cap3 <> 0 Then
                mCONCEPTOS2("CRED").Total() = mCONCEPTOS2("CRED").Cap3
            End If

            'ISPT-SUBSIDIO-CREDITO
            Dim Calculo As Double
            ' The net uses the totals after all overrides, so captured IMP1 and CRED values flow
            ' into it. For example, IMP1 201.37, SUBS 50 and CRED 180 give -28.63. That negative
            ' amount goes to 51A, and 51 stays at zero.
            Calculo = mCONCEPTOS2("IMP1").Total() - (mCONCEPTOS2("SUBS").Total() + mCONCEPTOS2("CRED").Total())
            ' A result of exactly zero takes the Else branch, which leaves both 51 and 51A at
            ' zero.
            If Calculo > 0 Then
                mCONCEPTOS2("51").Total() = Calculo
                mCONCEPTOS2("51A").Total() = 0
            Else
                mCONCEPTOS2("51").Total() = 0
                mCONCEPTOS2("51A").Total() = Calculo
            End If
            If mCONCEPTOS2("51").Capturado Then
                If mCONCEPTOS2("51").Cap1 <> 0 Then
                    mCONCEPTOS2("51").Total() = mCONCEPTOS2("51").Cap1
                ElseIf mCONCEPTOS2("51").Cap2 <> 0 Then
                    mCONCEPTOS2("51").Total() = mCONCEPTOS2("51").Cap2
                ElseIf mCONCEPTOS2("51").Cap3 <> 0 Then
                    mCONCEPTOS2("51").Total() = mCONCEPTOS2("51").Cap3
                End If
            End If
            ' Unlike 51 just above, 51A's Cap fields take effect without checking Capturado.
            If mCONCEPTOS2("51A").Cap1 <> 0 Then
                mCONCEPTOS2("51A").Total() = mCONCEPTOS2("51A").Cap1
            ElseIf mCONCEPTOS2("51A").Cap2 <> 0 Then
                mCONCEPTOS2("51A").Total() = mCONCEPTOS2("51A").Cap2
            ElseIf mCONCEPTOS2("51A").Cap3 <> 0 Then
                mCONCEPTOS2("51A").Total() = mCONCEPTOS2("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds 51B as the sum of up to three parts, one for each of concepts 30, 21 and 29 whose
    ''' Reglamento is 86. Each part spreads its amount over a month (amount / 365 * 30) and finds
    ''' how much the monthly bracket result rises when that slice is added to a 30-day salary. That
    ''' rate of rise is then applied to the full amount. For example, a daily salary of 300 gives a
    ''' base of 9,000, and 3,650 adds 300 to the month. If the result rises by 30, the rate is 0.10
    ''' and the part is 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
        Dim SueldoDiario As Double '----- SUELDO DIARIO POR DIAS TRABAJADOS MENSUAL
        Dim ComplementoAguinaldo As Double '----- Complemento Aguinaldo
        Dim ComplementoPV As Double '----- Complemento Prima Vacacional
        Dim ComplementoPDom As Double '----- Complemento Prima Dominical
        Dim TotalPercepciones86 As Double '-----  Los conceptos 30, 21 y 29 
        Dim TotalPercepciones86M As Double '-----  Los conceptos 30, 21 y 29 MENSUALIZADO
        Dim ISRExtraMensual As Double '----- Diferencia ISPT Mensual
        Dim FactorComplemento As Double '----- Diferencia ISPT Mensual entre suma de Percepciones 86 mensualizado
        Dim mISP86 As New CLS_IMPUESTOS
        Dim mISP86MS As New CLS_IMPUESTOS
        Dim mISP86M As New CLS_IMPUESTOS
        Dim TotalPercepciones86MP As Double '-----  Los conceptos 30, 21 y 29 MENSUALIZADO
        Dim TotalPercepciones86S As Double '-----  Los conceptos 30, 21 y 29 SUMA MENSUAL
        Dim ISPT86 As Double
        Dim ISPT86MP As Double
        Dim ISPT86S As Double
        Dim DiasMensuales As Integer

        Try
            mCONCEPTOS2 = mCONCEPTOS

            ISPT86 = 0 : ISPT86MP = 0 : ISPT86S = 0
            DiasMensuales = 30

            ' SueldoDiario here holds a 30-day month, not a daily figure. mISP86 keeps the bracket
            ' result on that base as the reference for all three comparisons below.
            SueldoDiario = mTRABAJADOR.SueldoDiario * DiasMensuales
            mISP86.CalculoReglamento113SinSubsEmp_(SueldoDiario)

            If mCONCEPTOS2("30").Reglamento = 86 Then
                ' A captured 51B skips the concept 30 computation and uses Cap1 as that part.
                If mCONCEPTOS2("51B").Capturado Then
                    ISPT86MP = mCONCEPTOS2("51B").Cap1
                Else
                    ' Only the amount of 30 above EX30 counts. Concept 21 does the same with EX21,
                    ' while concept 29 uses its full total.
                    ComplementoAguinaldo = mCONCEPTOS2("30").Total - mCONCEPTOS2("EX30").Total
                    TotalPercepciones86 = ComplementoAguinaldo
                    ComplementoPV = ComplementoAguinaldo / 365 * DiasMensuales
                    TotalPercepciones86M = SueldoDiario + ComplementoPV
                    mISP86MS.CalculoReglamento113SinSubsEmp_(TotalPercepciones86M)
                    ISRExtraMensual = mISP86MS.ISPT - mISP86.ISPT
                    ' A zero monthly slice would make the rate divide by zero, so that part is set
                    ' to zero instead. This covers a zero amount, and also one exactly matched by
                    ' its exempt concept.
                    If ComplementoPV <> 0 Then
                        FactorComplemento = ISRExtraMensual / ComplementoPV
                        ISPT86MP = (TotalPercepciones86) * FactorComplemento
                    Else
                        ISPT86MP = 0
                    End If

                    ' Concept 30's part is dropped when 890Z or 590Z is captured and either of
                    ' them has a nonzero Cap1. The two conditions may be met by different
                    ' concepts.
                    If (mCONCEPTOS2("890Z").Capturado Or mCONCEPTOS2("590Z").Capturado) And (mCONCEPTOS2("890Z").Cap1 <> 0 Or mCONCEPTOS2("590Z").Cap1 <> 0) Then
                        ISPT86MP = 0
                    End If


                End If
            Else
                ISPT86MP = 0
            End If

            If mCONCEPTOS2("21").Reglamento = 86 Then
                ComplementoAguinaldo = mCONCEPTOS2("21").Total - mCONCEPTOS2("EX21").Total
                TotalPercepciones86 = ComplementoAguinaldo
                ComplementoPV = ComplementoAguinaldo / 365 * DiasMensuales
                TotalPercepciones86M = SueldoDiario + ComplementoPV
                ' mISP86M is shared by the 21 and 29 steps, and its ISPT is read right after each
                ' call.
                mISP86M.CalculoReglamento113SinSubsEmp_(TotalPercepciones86M)
                ISRExtraMensual = mISP86M.ISPT - mISP86.ISPT
                If ComplementoPV <> 0 Then
                    FactorComplemento = ISRExtraMensual / ComplementoPV
                    ISPT86S = TotalPercepciones86 * FactorComplemento
                Else
                    ISPT86S = 0
                End If

            Else
                ISPT86S = 0
            End If


            If mCONCEPTOS2("29").Reglamento = 86 Then
                ComplementoAguinaldo = mCONCEPTOS2("29").Total
                TotalPercepciones86 = ComplementoAguinaldo
                ComplementoPV = ComplementoAguinaldo / 365 * DiasMensuales
                TotalPercepciones86M = SueldoDiario + ComplementoPV
                mISP86M.CalculoReglamento113SinSubsEmp_(TotalPercepciones86M)
                ISRExtraMensual = mISP86M.ISPT - mISP86.ISPT
                If ComplementoPV <> 0 Then
                    FactorComplemento = ISRExtraMensual / ComplementoPV
                    ISPT86 = TotalPercepciones86 * FactorComplemento
                Else
                    ISPT86 = 0
                End If

            Else
                ISPT86 = 0
            End If

            ' A captured 51B takes Cap1 even when Cap1 is zero, which replaces the sum of the
            ' three parts. Otherwise the three parts are added, and a negative sum is clamped to
            ' zero.
            If mCONCEPTOS2("51B").Capturado Then
                mCONCEPTOS2("51B").Total() = mCONCEPTOS2("51B").Cap1
            Else
                mCONCEPTOS2("51B").Total() = ISPT86MP + ISPT86S + ISPT86
                If mCONCEPTOS2("51B").Total() < 0 Then mCONCEPTOS2("51B").Total() = 0
            End If
            ' For a period flagged IsEspecial but not IsEspecial2, the amounts 51, 51A, IMP1 and
            ' CRED are zeroed, while 51B keeps the value just set.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCONCEPTOS2("51A").Total() = 0
                mCONCEPTOS2("51").Total() = 0
                mCONCEPTOS2("IMP1").Total() = 0
                mCONCEPTOS2("CRED").Total() = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFO_504.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The average tax rate on a month of salary is applied to PGR3. For example, a daily salary of
    ''' 400 in a 31-day month gives 12,400. A tax of 1,240 on that is a 10% rate, so a PGR3 of 3,000
    ''' puts 300 in 51C. A zero daily salary leaves the rate at zero, so 51C gets zero.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mImpuesto As Double = 0
        Dim mDiario As Double
        Dim DIAS As Integer
        Dim mNeto As Double
        Dim TasaPromedio As Double
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mISPT As Double
        Dim mCreditoProporcional As Double
        Dim mISP79 As New CLS_IMPUESTOS
        Try
            ' A captured 51C takes its first nonzero Cap field, or zero if all three are zero. The
            ' method then exits without computing anything.
            mCONCEPTO = mCONCEPTOS.Item("51C")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total() = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total() = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total() = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total() = 0
                End If
                Exit Function
            End If

            ' The month length comes from the period's start date, so a period starting in
            ' February uses 28 or 29 days.
            DIAS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mDiario = mTRABAJADOR.SueldoDiario * DIAS
            mISP79.CalculoReglamento113SinSubsEmp_(mDiario)
            mISPT = mISP79.ISPT
            If mDiario <> 0 Then TasaPromedio = mISPT / mDiario
            mNeto = mCONCEPTOS.Item("PGR3").Total
            mCreditoProporcional = mNeto * TasaPromedio
            ' A negative product moves its absolute value into concept 800 and sets 51C to zero.
            ' Concept 800 is untouched in every other case.
            If mCreditoProporcional < 0 Then
                mCONCEPTOS.Item("800").Total() = mCreditoProporcional * -1
                mCONCEPTO.Total() = 0
            Else
                mCONCEPTO.Total() = mCreditoProporcional
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' Splits a captured 51D by the sign of Cap1: a negative value becomes a positive 890Z
            ' total, and a positive value becomes the 590Z total. For example, -250 gives an 890Z
            ' of 250. Cap2 and Cap3 are not consulted.
            mCONCEPTO = mCONCEPTOS.Item("51D")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    If mCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total() = mCONCEPTO.Cap1 * -1
                    ElseIf mCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total() = mCONCEPTO.Cap1
                    End If
                End If
                ' 51D is then fully reset and its capture flag cleared. A second run therefore
                ' finds nothing captured and leaves 890Z and 590Z as they are.
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero Cap field wins regardless of Capturado. With all three fields zero, 51B's
    ''' Total is left unchanged.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total() = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total() = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total() = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C takes Cap1, or zero when Cap1 is zero. Otherwise, every balance entry for 51C
    ''' adds to its Total.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mSaldo As Double
        Dim Objeto As CLS_SALDOS
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total() = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If

            Else
                If Not mSALDOS Is Nothing Then
                    For Each Objeto In mSALDOS
                        If Objeto.ClaveConcepto = "51C" Then

                            ' mSaldo is what would remain after Descuento. If it is positive, the
                            ' full Descuento is added and the remainder becomes the new Saldo;
                            ' otherwise only the current Saldo is added and Saldo becomes zero.
                            ' For example, Saldo 500 with Descuento 200 adds 200 and leaves 300,
                            ' while Saldo 150 with Descuento 200 adds 150 and leaves 0.
                            mSaldo = Objeto.Saldo - Objeto.Descuento
                            'Se compara primero el saldo antes de descontarlo con la deducciones porque ya lo descontó en el proceso PRE-IMSS
                            With mCONCEPTOS.Item("51C")
                                ' Total accumulates with +=, so several matching balance entries
                                ' add up on top of any earlier Total. Saldo, by contrast, is
                                ' overwritten, so only the last matching entry's remainder is
                                ' kept.
                                .Total += IIf(mSaldo > 0, Objeto.Descuento, Objeto.Saldo)
                                mCONCEPTOS.Item("51C").Saldo = IIf(mSaldo > 0, mSaldo, 0)
                            End With
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same ordered override as the 51B adjustment: the first nonzero Cap field
                ' replaces 51E's Total, and with none the Total is unchanged.
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total() = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total() = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total() = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' A captured 51B takes Cap1 even when it is zero. Exento and Gravado are cleared
                ' whether or not 51B was captured.
                If .Item("51B").Capturado Then
                    .Item("51B").Total() = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' Writes the same 51C concept that d_51C_AJUSTE_CREDITO_ and d_51xx_REGLAMENTO_79_
                ' fill, so whichever runs last sets its Total. Only Cap1 is used, and both Exento
                ' and Gravado are always cleared.
                If .Item("51C").Capturado Then
                    .Item("51C").Total() = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' A captured 51D takes Cap1. If d_51D_AjusteAnualIspt has already run, it has
                ' cleared Capturado, so this branch is skipped and only Exento and Gravado are
                ' cleared.
                If .Item("51D").Capturado Then
                    .Item("51D").Total() = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' A captured 51E takes Cap1 even when it is zero, unlike
                ' d_51E_ComplementoSubsidioEmpleo, which skips zero fields. Exento and Gravado are
                ' cleared in either case.
                If .Item("51E").Capturado Then
                    .Item("51E").Total() = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

#Region "BECARIOS"

    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO2 As CLS_PERIODO
        Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS
        Dim dr As Data.DataTable
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim ISRAntes As Double, SUBPEAntes As Double
        Dim SUBCAU As Double, ISPT As Double, TASA As Double
        Dim SubsidioParaEmpleo As Double, NETO As Double
        Dim Proyexced As Double
        Dim TI As CLS_TABLAS_IMPUESTOS
        Dim TS As CLS_TABLAS_IMPUESTOS
        Dim TC As CLS_TABLAS_IMPUESTOS

        Try
            mTRABAJADOR2 = mTRABAJADOR
            mCONCEPTOS2 = mCONCEPTOS
            mPERIODO2 = mPERIODO
            mANUALES2 = mANUALES
            Dim ISH As Double

            ISH = mCONCEPTOS2("01A").Total * 0.1 '-------- TASA DEL 10%

            ' The result overwrites 51G without any Capturado check, so a manual value never
            ' survives. For example, an 01A of 8,000 gives 800.
            mCONCEPTOS2("51G").Total() = ISH

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured 51H takes Cap1. Without a capture its Total is left unchanged, while
                ' Exento and Gravado are still cleared.
                If .Item("51H").Capturado Then
                    .Item("51H").Total() = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function


    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured 51I takes Cap1. Without a capture its Total is left unchanged, while
                ' Exento and Gravado are still cleared.
                If .Item("51I").Capturado Then
                    .Item("51I").Total() = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function


    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total() = .Item("51J").Cap1
                Else
                    ' Without a capture, 51J is 16% of 01A stored as a negative amount. For
                    ' example, an 01A of 8,000 gives -1,280.
                    .Item("51J").Total() = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    '51F_IVA_RETENIDO_ ()
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total() = .Item("51F").Cap1
                Else
                    ' Without a capture, 51F is two thirds of 51J with the sign flipped, so the
                    ' 51J method must run first. Continuing the example, a 51J of -1,280 gives
                    ' 853.33.
                    .Item("51F").Total() = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

#End Region
End Class
