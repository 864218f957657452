' Payroll formula methods that each read and rewrite entries of a concept collection keyed by
' short codes, changing Total (and at times Exento, Gravado, Saldo or the Cap fields) in place;
' none of them assigns a return value. Most follow one pattern: a Total is computed, then a manual
' capture replaces it, taking the first nonzero of Cap1, Cap2 and Cap3, sometimes only when
' Capturado is set. Tax amounts come from bracket rows returned by the CLS_TABLAS_IMPUESTOS
' lookups (LimiteInferior, CuotaFija, and Excedente as a percent) or from
' CLS_IMPUESTOS.CalculoReglamento113SinSubsEmp_. Some methods read totals that others write, so
' call order matters: d_51F_IVA_RETENIDO_ reads 51J, and the tax methods read PGR1, DNOM, DPEND,
' PGR3 and 01A. Each method catches its own exceptions and shows them in a message box, keeping
' any totals it had already written.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports MinetraCore.CLS_FUNCIONES
Partial Public Class CLS_CRYSTAL_DRANORO_027 : Implements I_FORMULARIO

    ''' <summary>
    ''' Spreads what remains of the month's tax over the periods still left in it. Income is
    ''' projected to a monthly base, the bracket tax is computed on that base, and the amount
    ''' already accumulated this month is subtracted. The rest is then divided evenly across the
    ''' remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            Dim mNomina As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Dim mPeriodo As CLS_PERIODO = mPERIODO
            Dim mPeriodosAnt As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Limite, CFija, Tasa, ISPT As Double
            Dim TAB0113 As CLS_TABLAS_IMPUESTOS
            Dim TAB0114 As CLS_TABLAS_IMPUESTOS
            Dim TAB0115 As CLS_TABLAS_IMPUESTOS
            ' Counts the current period and every later one in the month. For example,
            ' SecuenciasMes 4 and SecuenciaActual 2 give 3. The floor of 1 keeps the divisions
            ' further down from using zero or a negative count.
            Dim Secuencias As Integer = mPeriodo.SecuenciasMes - mPeriodo.SecuenciaActual + 1
            If Secuencias <= 0 Then Secuencias = 1
            Dim PGR01, CR As Double
            ' A captured PGR1 Cap1 is used as the monthly base exactly as entered. Otherwise this
            ' period's total is repeated for each remaining period and added to the month's
            ' accumulation. For example, 5,000 × 3 + 4,000 = 19,000.
            If mNomina.Item("PGR1").Capturado = True Then
                mNomina.Item("PGR1").Total = mNomina.Item("PGR1").Cap1
                PGR01 = mNomina.Item("PGR1").Total
            Else
                PGR01 = mNomina.Item("PGR1").Total * Secuencias + mPeriodosAnt.Item("PGR1").AcumuladoMensual
            End If
            ' The test uses this period's PGR1 Total, not PGR01. A zero or negative total zeroes
            ' IMP1, CRED and SUBS and skips the bracket lookups.
            If mNomina.Item("PGR1").Total > 0 Then
                TAB0113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR01)
                TAB0114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR01)
                TAB0115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR01)
                If mNomina.Item("IMP1").Capturado = True Then
                    mNomina.Item("IMP1").Total = mNomina.Item("IMP1").Cap1
                Else
                    'Calculando el ISPT
                    Limite = TAB0113.LimiteInferior
                    CFija = TAB0113.CuotaFija
                    Tasa = TAB0113.Excedente / 100
                    ' This is the monthly bracket tax. Subtracting what IMP1 has already
                    ' accumulated this month leaves the part still owed.
                    ISPT = (PGR01 - Limite) * Tasa + CFija
                    mNomina.Item("IMP1").Total = ISPT - mPeriodosAnt.Item("IMP1").AcumuladoMensual
                End If
                If mNomina.Item("CRED").Capturado = True Then
                    mNomina.Item("CRED").Total = mNomina.Item("CRED").Cap1
                Else
                    Dim CRED As Double
                    ' CRED is the CuotaFija of the TAB0115 row for the monthly base, less what
                    ' CRED has already accumulated this month.
                    CRED = TAB0115.CuotaFija
                    mNomina.Item("CRED").Total = CRED - mPeriodosAnt.Item("CRED").AcumuladoMensual
                End If
                ' This runs after the capture branches, so a captured Cap1 for IMP1 or CRED is
                ' divided as well. For example, 900 still owed over 3 periods gives 300 this
                ' period.
                mNomina.Item("IMP1").Total = mNomina.Item("IMP1").Total / Secuencias
                mNomina.Item("CRED").Total = mNomina.Item("CRED").Total / Secuencias
            Else
                mNomina.Item("IMP1").Total = 0
                mNomina.Item("CRED").Total = 0
                mNomina.Item("SUBS").Total = 0
            End If
            ' A positive net goes to 51 and a negative one goes to 51A as a negative value. An
            ' exact zero leaves both with whatever they already held.
            Dim resultados As Double = mNomina.Item("IMP1").Total - mNomina.Item("CRED").Total
            If resultados > 0 Then
                mNomina.Item("51").Total = resultados
                mNomina.Item("51A").Total = 0
            ElseIf resultados < 0 Then
                mNomina.Item("51").Total = 0
                mNomina.Item("51A").Total = resultados
            End If
            ' A captured 51 clears 51A even when all three captures are zero, and in that case 51
            ' keeps the computed value.
            If mNomina.Item("51").Capturado = True Then
                If mNomina.Item("51").Cap1 <> 0 Then
                    mNomina.Item("51").Total = mNomina.Item("51").Cap1
                ElseIf mNomina.Item("51").Cap2 <> 0 Then
                    mNomina.Item("51").Total = mNomina.Item("51").Cap2
                ElseIf mNomina.Item("51").Cap3 <> 0 Then
                    mNomina.Item("51").Total = mNomina.Item("51").Cap3
                End If
                mNomina.Item("51A").Total = 0
            End If
            ' This check runs after the one for 51. If both 51 and 51A are captured, 51A wins and
            ' 51 ends at zero.
            If mNomina.Item("51A").Capturado = True Then
                If mNomina.Item("51A").Cap1 <> 0 Then
                    mNomina.Item("51A").Total = mNomina.Item("51A").Cap1
                ElseIf mNomina.Item("51A").Cap2 <> 0 Then
                    mNomina.Item("51A").Total = mNomina.Item("51A").Cap2
                ElseIf mNomina.Item("51A").Cap3 <> 0 Then
                    mNomina.Item("51A").Total = mNomina.Item("51A").Cap3
                End If
                mNomina.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Passes every argument, Operacion included, to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto and
    ''' adds nothing of its own besides the error message.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes this period's tax on the days it pays. It scales period income up to a month, works
    ''' out the bracket tax and related amounts on that monthly figure, and prorates each one back
    ''' by dlq. It then nets IMP1 against SUBS and CRED into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            Dim mNomina As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Dim mPeriodo As CLS_PERIODO = mPERIODO
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
            ' The fixed 30.4166 is what the rest of the method uses; it replaces the value just
            ' read from gPARAMS02.
            DiasProyecta = 30.4166
            Dim DiasLaboradosFraccion, dlq, CRED, Operacion, AJUSTE As Double
            Dim Limite, CFija, Tasa, Excedente, ISPT, ISPTProyectado As Double
            Dim Limite2, CFija2, Tasa2, Excedente2, SUBSIDIO, ISPTNeto As Double
            Dim Limite3, CFija3, FactorProyeccion As Double
            Dim TAB0113 As CLS_TABLAS_IMPUESTOS
            Dim TAB0114 As CLS_TABLAS_IMPUESTOS
            Dim TAB0115 As CLS_TABLAS_IMPUESTOS

            ' Days paid in the period. At zero, the monthly factor is taken as zero, so the
            ' amounts prorated to the days paid come out at zero.
            dlq = mNomina.Item("DNOM").Total + mNomina.Item("DPEND").Total
            ' Any nonzero capture replaces PGR1, Cap1 first, without checking Capturado.
            If mNomina.Item("PGR1").Cap1 <> 0 Then
                mNomina.Item("PGR1").Total = mNomina.Item("PGR1").Cap1
            ElseIf mNomina.Item("PGR1").Cap2 <> 0 Then
                mNomina.Item("PGR1").Total = mNomina.Item("PGR1").Cap2
            ElseIf mNomina.Item("PGR1").Cap3 <> 0 Then
                mNomina.Item("PGR1").Total = mNomina.Item("PGR1").Cap3
            End If
            ' Scales the period income, after any capture above, to a month of DiasProyecta
            ' days. For example, 3,000 over 15 days gives 3,000 / 15 × 30.4166 = 6,083.32.
            FactorProyeccion = If(dlq <> 0, mNomina.Item("PGR1").Total / dlq * DiasProyecta, 0)
            ' Rows are chosen by the projected monthly amount. When dlq is zero, they are looked
            ' up for 0.
            TAB0113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(FactorProyeccion)
            TAB0114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(FactorProyeccion)
            TAB0115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(FactorProyeccion)

            'BloqueA
            Limite = TAB0113.LimiteInferior
            CFija = TAB0113.CuotaFija
            Tasa = TAB0113.Excedente / 100
            Excedente = FactorProyeccion - Limite
            ' For example, take a row with LimiteInferior 5,000, CuotaFija 300 and Excedente 10.
            ' The monthly figure 6,083.32 gives (1,083.32 × 0.10) + 300 = 408.33, and 408.33 /
            ' 30.4166 × 15 ≈ 201.37 for the period.
            ISPT = Excedente * Tasa + CFija
            ISPTProyectado = ISPT / DiasProyecta * dlq
            mNomina.Item("IMP1").Total = ISPTProyectado
            ' The computed IMP1 is only replaced when Capturado is set. If all three captures are
            ' zero, the prorated value stays.
            If mNomina.Item("IMP1").Capturado = True Then
                If mNomina.Item("IMP1").Cap1 <> 0 Then
                    mNomina.Item("IMP1").Total = mNomina.Item("IMP1").Cap1
                ElseIf mNomina.Item("IMP1").Cap2 <> 0 Then
                    mNomina.Item("IMP1").Total = mNomina.Item("IMP1").Cap2
                ElseIf mNomina.Item("IMP1").Cap3 <> 0 Then
                    mNomina.Item("IMP1").Total = mNomina.Item("IMP1").Cap3
                End If
            End If
            'BloqueB
            Limite2 = TAB0114.LimiteInferior
            CFija2 = TAB0114.CuotaFija
            Tasa2 = TAB0114.Excedente / 100
            ' Combines the TAB0113 rate (Tasa) with the TAB0114 row's limit, rate and fixed fee.
            ' SUBS is that amount times gPARAMS02.FactorSubcidio, prorated to dlq days.
            Excedente2 = (FactorProyeccion - Limite2) * Tasa * Tasa2 + CFija2
            SUBSIDIO = Excedente2 * gPARAMS02.FactorSubcidio
            mNomina.Item("SUBS").Total = SUBSIDIO / DiasProyecta * dlq
            'Calculo Para Efecto anual
            ISPTNeto = ((FactorProyeccion - Limite2) * Tasa * Tasa2 + CFija2) - SUBSIDIO
            mNomina.Item("SUBN").Total = ISPTNeto / DiasProyecta * dlq


            Limite3 = 0
            CFija3 = TAB0115.CuotaFija
            ' CRED is the TAB0115 fixed fee prorated to dlq days. Any nonzero capture replaces it
            ' even when Capturado is not set.
            mNomina.Item("CRED").Total = CFija3 / DiasProyecta * dlq
            If mNomina.Item("CRED").Cap1 <> 0 Then
                mNomina.Item("CRED").Total = mNomina.Item("CRED").Cap1
            ElseIf mNomina.Item("CRED").Cap2 <> 0 Then
                mNomina.Item("CRED").Total = mNomina.Item("CRED").Cap2
            ElseIf mNomina.Item("CRED").Cap3 <> 0 Then
                mNomina.Item("CRED").Total = mNomina.Item("CRED").Cap3
            End If
            ' Uses IMP1, SUBS and CRED after their overrides. A zero or negative result goes to
            ' 51A, so an exact zero leaves both 51 and 51A at zero.
            AJUSTE = mNomina.Item("IMP1").Total - (mNomina.Item("SUBS").Total + mNomina.Item("CRED").Total)
            If AJUSTE > 0 Then
                mNomina.Item("51").Total = AJUSTE
                mNomina.Item("51A").Total = 0
            Else
                mNomina.Item("51").Total = 0
                mNomina.Item("51A").Total = AJUSTE
            End If
            ' Unlike d_51_ISPT_Proyecta, a captured 51 here does not clear 51A.
            If mNomina.Item("51").Capturado = True Then
                If mNomina.Item("51").Cap1 <> 0 Then
                    mNomina.Item("51").Total = mNomina.Item("51").Cap1
                ElseIf mNomina.Item("51").Cap2 <> 0 Then
                    mNomina.Item("51").Total = mNomina.Item("51").Cap2
                ElseIf mNomina.Item("51").Cap3 <> 0 Then
                    mNomina.Item("51").Total = mNomina.Item("51").Cap3
                End If
            End If
            ' 51A takes any nonzero capture without checking Capturado, and 51 is left as it is.
            If mNomina.Item("51A").Cap1 <> 0 Then
                mNomina.Item("51A").Total = mNomina.Item("51A").Cap1
            ElseIf mNomina.Item("51A").Cap2 <> 0 Then
                mNomina.Item("51A").Total = mNomina.Item("51A").Cap2
            ElseIf mNomina.Item("51A").Cap3 <> 0 Then
                mNomina.Item("51A").Total = mNomina.Item("51A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the tax on concepts 30, 21 and 29 when their Reglamento is 86. For each one, a
    ''' thirtieth-day share of the yearly amount is added to a 30-day salary base, and the tax
    ''' increase is turned into a rate that is applied to the whole amount. For example, 3,650 adds
    ''' 300 to the base; if the tax rises by 45, the rate is 0.15 and the tax on that concept is
    ''' 547.50. The three results are added into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mISPT As New CLS_IMPUESTOS
        Dim mISPT2 As New CLS_IMPUESTOS
        Dim mISPT3 As New CLS_IMPUESTOS
        Try
            Dim mNomina As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim baseImss, PrimaAguinaldo, IsptAguinaldo, IsptVacaciones, IsptPrimaVacacional As Double
            Dim isptActual, IsptProyectado, IsptDiario, IsptGravado, IsptGravado2, ImpuestoBase, TasaISPT As Double
            Dim PrimaVacaciones, PrimaVacacinalAntesISR As Double
            ' This uses a fixed 30 days, while d_51xx_REGLAMENTO_79_ uses the number of days in
            ' the period's month.
            Dim dpago As Integer = 30 'dias de pago ISR
            baseImss = mTRABAJADOR.SueldoDiario * dpago
            ' mISPT holds the tax on the base salary alone, and each concept's increase is
            ' measured against it.
            mISPT.CalculoReglamento113SinSubsEmp_(baseImss)
            If mNomina.Item("30").Reglamento = 86 Then
                ' A captured 51B skips the concept 30 calculation. The 51B block below then
                ' replaces the whole total with Cap1 anyway.
                If mNomina.Item("51B").Capturado = True Then
                    IsptAguinaldo = mNomina.Item("51B").Cap1
                Else
                    ' Concept 30's Total is taken net of EX30. IsptVacaciones holds concept 30's
                    ' monthly share here, and the concept 21 block assigns it again before reading
                    ' it.
                    PrimaAguinaldo = mNomina.Item("30").Total - mNomina.Item("EX30").Total
                    IsptVacaciones = PrimaAguinaldo / 365 * dpago
                    IsptProyectado = baseImss + IsptVacaciones
                    mISPT2.CalculoReglamento113SinSubsEmp_(IsptProyectado)
                    IsptGravado2 = mISPT2.ISPT - mISPT.ISPT
                    ' If the monthly share is zero, the rate cannot be derived, so that concept
                    ' contributes zero.
                    If IsptVacaciones <> 0 Then
                        IsptDiario = IsptGravado2 / IsptVacaciones
                        IsptAguinaldo = PrimaAguinaldo * IsptDiario
                    Else
                        IsptAguinaldo = 0
                    End If
                    ' The aguinaldo tax is dropped when 890Z or 590Z is captured and either one
                    ' has a nonzero Cap1. d_51D_AjusteAnualIspt writes only the Totals of those
                    ' keys, so on its own it does not trigger this.
                    If (mNomina.Item("890Z").Capturado = True Or
                        mNomina.Item("590Z").Capturado = True) And (mNomina.Item("890Z").Cap1 <> 0 Or
                                                               mNomina.Item("590Z").Cap1 <> 0) Then
                        IsptAguinaldo = 0
                    End If
                End If
            Else
                IsptAguinaldo = 0
            End If
            If mNomina.Item("21").Reglamento = 86 Then
                PrimaVacaciones = mNomina.Item("21").Total - mNomina.Item("EX21").Total
                IsptVacaciones = PrimaVacaciones / 365 * dpago
                IsptProyectado = baseImss + IsptVacaciones
                mISPT3.CalculoReglamento113SinSubsEmp_(IsptProyectado)
                IsptGravado2 = mISPT3.ISPT - mISPT.ISPT
                If IsptVacaciones <> 0 Then
                    IsptDiario = IsptGravado2 / IsptVacaciones
                    IsptVacaciones = PrimaVacaciones * IsptDiario
                Else
                    IsptVacaciones = 0
                End If

            Else
                IsptVacaciones = 0
            End If
            If mNomina.Item("29").Reglamento = 86 Then
                ' Concept 29 uses its full Total; no exempt part is subtracted, unlike concepts 30
                ' and 21.
                PrimaVacacinalAntesISR = mNomina.Item("29").Total
                IsptPrimaVacacional = PrimaVacacinalAntesISR / 365 * dpago
                IsptProyectado = baseImss + IsptPrimaVacacional
                mISPT3.CalculoReglamento113SinSubsEmp_(IsptProyectado)
                IsptGravado2 = mISPT3.ISPT - mISPT.ISPT
                If IsptPrimaVacacional <> 0 Then
                    IsptDiario = IsptGravado2 / IsptPrimaVacacional
                    IsptPrimaVacacional = PrimaVacacinalAntesISR * IsptDiario
                Else
                    IsptPrimaVacacional = 0
                End If

            Else
                IsptPrimaVacacional = 0
            End If
            ' An uncaptured 51B is the sum of the three concept taxes, floored at zero.
            If mNomina.Item("51B").Capturado = True Then
                mNomina.Item("51B").Total = mNomina.Item("51B").Cap1
            Else
                mNomina.Item("51B").Total = IsptAguinaldo + IsptVacaciones + IsptPrimaVacacional
                If mNomina.Item("51B").Total < 0 Then
                    mNomina.Item("51B").Total = 0
                End If
            End If
            ' In a period marked IsEspecial but not IsEspecial2, the regular tax keys are zeroed,
            ' and only the 51B set above is kept.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mNomina.Item("51A").Total = 0
                mNomina.Item("51").Total = 0
                mNomina.Item("IMP1").Total = 0
                mNomina.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SELMERO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C from the worker's effective tax rate. The tax on SueldoDiario times the days in the
    ''' period's starting month is divided by that base, and the rate is applied to PGR3. For
    ''' example, 500 × 31 = 15,500 taxed at 2,325 gives 0.15, so a PGR3 of 2,000 gives 300.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mISPT As New CLS_IMPUESTOS
        Try
            '****************************Aplica Para 5.4 SELMERO************************************
            Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
            ' A captured 51C takes the first nonzero capture, or zero if all three are zero.
            If mConcepto.Capturado = True Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                Dim dpago, ISPVAC As Double
                dpago = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))
                Dim baseImss As Double = mTRABAJADOR.SueldoDiario * dpago
                mISPT.CalculoReglamento113SinSubsEmp_(baseImss)
                ' A SueldoDiario of zero makes this a Double division by zero, which gives NaN or
                ' infinity rather than an exception.
                ISPVAC = mISPT.ISPT / baseImss
                Dim PGR3 As Double = mCONCEPTOS.Item("PGR3").Total
                Dim IsptDiario As Double = PGR3 * ISPVAC
                ' A negative result, from a negative PGR3, is posted to 800 as a positive amount,
                ' and 51C is set to zero.
                If IsptDiario < 0 Then
                    'Colocar Concepto (800) Ajuste Negativo
                    mCONCEPTOS.Item("800").Total = IsptDiario * -1
                    mConcepto.Total = 0
                Else
                    mConcepto.Total = IsptDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Posts a captured 51D Cap1 to 890Z as a positive amount when Cap1 is negative, or to 590Z
    ''' when it is positive.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '****************************Aplica Para 5.4 SELMERO************************************
            Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If mConcepto.Capturado = True Then
                If mConcepto.Cap1 <> 0 Then
                    If mConcepto.Cap1 < 0 Then
                        '************ ATENCION EN ESTA FORMULA YA SE SUMA EL SUBS NEG ********
                        mCONCEPTOS.Item("890Z").Total = mConcepto.Cap1 * -1
                    ElseIf mConcepto.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = mConcepto.Cap1
                    End If
                End If
                ' 51D is cleared completely, Capturado included, even when Cap1 was zero. Cap2 and
                ' Cap3 are discarded, and a repeat call finds nothing to post.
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
    ''' The first nonzero capture replaces 51B whether or not Capturado is set. If all three are
    ''' zero, Total is left unchanged.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 51C is not captured, each saldo entry with ClaveConcepto 51C takes its Descuento if the
    ''' balance exceeds it, or else the whole remaining Saldo. For example, Saldo 1,000 and
    ''' Descuento 300 add 300 and leave 700; Saldo 200 and Descuento 300 add 200 and leave 0.
    ''' Amounts are added onto the existing Total, and with several matching entries the Saldo of
    ''' the last one remains. If mSALDOS is Nothing, nothing changes.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado = True Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    Dim mSaldo As CLS_SALDOS
                    Dim Credito As Double
                    For Each mSaldo In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            Credito = mSaldo.Saldo - mSaldo.Descuento
                            mCONCEPTOS.Item("51C").Total += IIf(Credito > 0, mSaldo.Descuento, mSaldo.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(Credito > 0, Credito, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero capture rule as d_51B_AJUSTE_ISPT_, applied to 51E.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, 51B takes Cap1 even if it is zero. Exento and Gravado are cleared on every
    ''' call.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado = True Then .Item("51B").Total = .Item("51B").Cap1
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same capture-and-clear rule as d_51B_ISR_RLISR_ART_148142_, applied to 51C.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado = True Then .Item("51C").Total = .Item("51C").Cap1
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture-and-clear rule, applied to 51D.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado = True Then .Item("51D").Total = .Item("51D").Cap1
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same capture-and-clear rule, applied to 51E.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado = True Then .Item("51E").Total = .Item("51E").Cap1
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51G is always 10% of 01A's Total, with no capture check. For example, 10,000 gives 1,000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trabajador As CLS_TRABAJADORc
        Dim mNomina As CLS_COLLECTION_CONCEPTOS
        'Dim mPeriodo As CLS_PERIODO
        Dim mPeriodosAnt As CLS_COLLECTION_CONCEPTOS
        Try
            Trabajador = mTRABAJADOR
            mNomina = mCONCEPTOS
            mPeriodo = mPERIODO
            mPeriodosAnt = mANUALES
            Dim Limite, CFija, Tasa, Excedente, ISPT, ISPTProyectado, ISPTNeto, IVA, IVA_FRACCION, IVAPROYECTADO As Double
            Dim Limite2, CFija2, Tasa2, Excedente2, SUBSIDIO, dlq, FactorProyeccion, IngresoMensualSimulado, vac, diasAguinaldo, PrimaVacacional, DiasLaborados As Double
            Dim PrimaDominical As Double
            Dim Limite3, CFija3, FactorProyeccion3 As Double
            Dim TAB0113 As CLS_TABLAS_IMPUESTOS
            Dim TAB0114 As CLS_TABLAS_IMPUESTOS
            Dim TAB0115 As CLS_TABLAS_IMPUESTOS
            Dim ImporteBruto, IsrHonor As Double
            ImporteBruto = mNomina.Item("01A").Total
            IsrHonor = ImporteBruto * 0.1
            mNomina.Item("51G").Total = IsrHonor
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture-and-clear rule, applied to 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado = True Then .Item("51H").Total = .Item("51H").Cap1
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same capture-and-clear rule, applied to 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado = True Then .Item("51I").Total = .Item("51I").Cap1
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, 51J is 16% of 01A stored as a negative amount. For example, 10,000 gives
    ''' −1,600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado = True Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    'Calcula IVA
                    .Item("51J").Total = (.Item("01A").Total) * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, 51F is two thirds of 51J with the sign flipped, so it must run after
    ''' d_51J_IVA_CAUSADO_HONORARIOS_. For example, −1,600 gives 1,066.67.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado = True Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    'Calcula IVA Retenido
                    .Item("51F").Total = (.Item("51J").Total / 3 * 2) * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
End Class
