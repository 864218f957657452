' Computes a worker's payroll tax concepts for one period by reading and overwriting entries of a
' concept collection keyed by short codes such as PGR1, IMP1, CRED, 51 and 51A. Most routines give
' a captured amount (Capturado, or a nonzero Cap1, Cap2 or Cap3) priority over the computed one,
' then write Total and sometimes Exento, Gravado or Saldo. The ordinary tax routines take a
' bracket row for a taxable amount and compute (amount minus lower limit) times the rate percent
' plus the fixed fee. The regulation routines instead compare CLS_IMPUESTOS results with and
' without an extra income. Some routines read totals that others write, such as 51F reading 51J
' and the regulation 86 routine reading 890Z and 590Z, so call order changes results. Errors are
' caught and shown in a message box, which leaves the collections partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.DllDevExpress.Extensiones
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports System.Data.SqlClient
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO
#Region "Impuestos Proyectados"

    ''' <summary>
    ''' Projects the tax over the remaining sequences of the month and spreads what is still owed
    ''' across them. diasRestantes counts the current sequence too: with SecuenciasMes 4 and
    ''' SecuenciaActual 3 it is 2. Clamping it to at least 1 keeps the divisions further down from
    ''' dividing by zero or by a negative count.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            Dim RANGO_INF As Double
                            Dim diasRestantes As Integer
                            diasRestantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            If diasRestantes <= 0 Then diasRestantes = 1
                            Dim CUOTA_FIJA As Double
                            Dim EXCEDENTE As Double
                            Dim IMPORTE_EXCEDENTE As Double
                            Dim CREDITO As Double
                            '*************************************************
                            Dim TotaGr1 As Double
                            ' A captured PGR1 replaces the projection entirely: Cap1 becomes the
                            ' full taxable amount for the month, and it is not multiplied by the
                            ' remaining sequences.
                            If .Item("PGR1").Capturado Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                TotaGr1 = .Item("PGR1").Total
                            Else
                                ' The projected monthly taxable amount is this period's taxable
                                ' total times the remaining sequences plus what has already
                                ' accumulated this month, for example 5000 * 2 + 4000 = 14000.
                                TotaGr1 = (.Item("PGR1").Total * diasRestantes) + mANUALES.Item("PGR1").AcumuladoMensual 'Gravado 
                            End If

                            ' The test uses this period's PGR1 total, not the projected amount. A
                            ' zero or negative period total therefore zeroes IMP1, CRED and SUBS
                            ' even when accumulated income exists.
                            If .Item("PGR1").Total > 0 Then
                                ' All bracket rows are chosen by the projected monthly amount, not
                                ' by the period amount.
                                Dim mTablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotaGr1)
                                Dim mTablaSUB As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotaGr1)
                                Dim mTablaCRED As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotaGr1)
                                '//////////////////////////////////////////////////////////////////////////////////////////
                                '// IMPUESTO //////////////////////////////////////////////////////////////////////////////////////////
                                'El tributable siempre debe llevar la operación ordinaria para calcular el impuesto
                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                Else
                                    ' With lower limit 10000, fixed fee 1000 and rate 20, the tax
                                    ' on 14000 is (14000 - 10000) * 0.20 + 1000 = 1800.
                                    ' Subtracting the 800 of IMP1 already accumulated this month
                                    ' leaves 1000 still owed.
                                    RANGO_INF = CDbl(mTablaISPT.LimiteInferior)
                                    CUOTA_FIJA = CDbl(mTablaISPT.CuotaFija)
                                    EXCEDENTE = CDbl(mTablaISPT.Excedente) / 100
                                    IMPORTE_EXCEDENTE = ((TotaGr1 - RANGO_INF) * EXCEDENTE) + CUOTA_FIJA
                                    .Item("IMP1").Total = IMPORTE_EXCEDENTE - mANUALES.Item("IMP1").AcumuladoMensual
                                End If

                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                Else
                                    ' The credit is the fixed fee of the credit row only, less
                                    ' what was already credited this month.
                                    CREDITO = CDbl(mTablaCRED.CuotaFija)
                                    .Item("CRED").Total = CREDITO - mANUALES.Item("CRED").AcumuladoMensual
                                End If

                                ' Both values are divided by the remaining sequences, captured
                                ' ones included. In the example, 1000 / 2 = 500 is charged in this
                                ' period.
                                .Item("IMP1").Total = .Item("IMP1").Total / diasRestantes
                                .Item("CRED").Total = .Item("CRED").Total / diasRestantes
                            Else
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("SUBS").Total = 0
                            End If

                            ' When the difference is exactly zero, neither branch runs, so 51 and
                            ' 51A keep whatever totals they already had.
                            Dim DIFERENCIA As Double = .Item("IMP1").Total - .Item("CRED").Total
                            If DIFERENCIA > 0 Then
                                .Item("51").Total = DIFERENCIA
                                .Item("51A").Total = 0
                            ElseIf DIFERENCIA < 0 Then
                                .Item("51").Total = 0
                                ' 51A receives the negative difference as it is, keeping its minus
                                ' sign.
                                .Item("51A").Total = DIFERENCIA
                            End If

                            ' A captured 51 takes the first nonzero of Cap1, Cap2 and Cap3. If all
                            ' three are zero, the computed 51 stays, but 51A is still zeroed.
                            If .Item("51").Capturado Then '//CALCULO MANUAL
                                If .Item("51").Cap1 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf .Item("51").Cap2 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf .Item("51").Cap3 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If
                                .Item("51A").Total = 0
                            End If

                            ' 51A is checked after 51. When both are captured, 51A's value stands
                            ' and 51 ends up zero.
                            If .Item("51A").Capturado Then '//CALCULO MANUAL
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
                End With
            End With
        Catch ex As Exception
            ' The worker's key is put into the message so the failing worker can be identified.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' All of the work is delegated to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto with the same
    ''' collections and the Operacion text. This wrapper only reports exceptions.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts the period's taxable income to a monthly equivalent of DiasProyecta days and
    ''' applies the tax, subsidy and credit rows to it. Each result is then scaled back to the
    ''' period's days, and 51 or 51A is set from the net.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim RANGO_INF As Double
                        Dim CUOTA_FIJA As Double
                        Dim EXCEDENTE As Double
                        Dim IMPORTE_EXCEDENTE As Double
                        Dim RANGO_INF_SUB As Double
                        Dim CUOTA_FIJA_SUB As Double
                        Dim EXCEDENTE_SUB As Double
                        Dim SUBSIDIO As Double
                        Dim CREDITO As Double
                        Dim GravadoT As Double
                        '// IMPUESTO //////////////////////////////////////////////////////////////////////////////////////////
                        Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
                        ' The value read from gPARAMS02 is replaced here, so the projection always
                        ' uses 30.4166 days.
                        DiasProyecta = 30.4166
                        ' Period days are paid days plus pending days. With 3000 taxable over 15
                        ' days, GravadoT = 3000 / 15 * 30.4166 = 6083.32. Zero days makes this
                        ' Double division yield NaN or Infinity rather than throw.
                        Dim dias As Double = .Item("DNOM").Total + .Item("DPEND").Total
                        GravadoT = (.Item("PGR1").Total / dias) * DiasProyecta
                        '/////////////////////
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            GravadoT = (.Item("PGR1").Total / dias) * DiasProyecta
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            GravadoT = (.Item("PGR1").Total / dias) * DiasProyecta
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            GravadoT = (.Item("PGR1").Total / dias) * DiasProyecta
                        End If
                        Dim mTablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GravadoT)
                        Dim mTablaSUB As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GravadoT)
                        Dim mTablaCRED As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GravadoT)

                        ' The monthly tax uses the same bracket formula as the projection routine.
                        ' The line after this block prorates it back: a monthly tax of 600 over 15
                        ' days gives 600 / 30.4166 * 15 = 295.89.
                        RANGO_INF = mTablaISPT.LimiteInferior
                        CUOTA_FIJA = mTablaISPT.CuotaFija
                        EXCEDENTE = mTablaISPT.Excedente / 100
                        IMPORTE_EXCEDENTE = ((GravadoT - RANGO_INF) * EXCEDENTE) + CUOTA_FIJA
                        '////////////////////

                        .Item("IMP1").Total = (IMPORTE_EXCEDENTE / DiasProyecta) * dias

                        ' Unlike PGR1, IMP1 is only overridden when its Capturado flag is set.
                        If .Item("IMP1").Capturado Then '//CALCULO MANUAL
                            If .Item("IMP1").Cap1 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            ElseIf .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            ElseIf .Item("IMP1").Cap3 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap3
                            End If
                        End If

                        RANGO_INF_SUB = mTablaSUB.LimiteInferior
                        CUOTA_FIJA_SUB = mTablaSUB.CuotaFija
                        EXCEDENTE_SUB = mTablaSUB.Excedente / 100
                        ' The subsidy multiplies the excess over the subsidy row's lower limit by
                        ' both the tax rate and the subsidy row's rate, adds that row's fixed fee,
                        ' and scales the result by gPARAMS02.FactorSubcidio. SUBN, set after it,
                        ' takes the same base minus SUBSIDIO, also prorated to the period's days.
                        SUBSIDIO = (((GravadoT - RANGO_INF_SUB) * EXCEDENTE * EXCEDENTE_SUB) + CUOTA_FIJA_SUB) * gPARAMS02.FactorSubcidio
                        .Item("SUBS").Total = (SUBSIDIO / DiasProyecta) * dias
                        '///////*********

                        .Item("SUBN").Total = ((((GravadoT - RANGO_INF_SUB) * EXCEDENTE * EXCEDENTE_SUB) + CUOTA_FIJA_SUB - SUBSIDIO) / DiasProyecta) * dias
                        '///////*********

                        CREDITO = mTablaCRED.CuotaFija
                        ' The credit is the credit row's fixed fee prorated to the period's days.
                        ' Any nonzero Cap value then overrides it without checking Capturado.
                        .Item("CRED").Total = (CREDITO / DiasProyecta) * dias
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If
                        ' Subsidy and credit are both subtracted. A zero difference falls into the
                        ' Else branch, so both 51 and 51A become 0.
                        Dim DIFERENCIA As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                        If DIFERENCIA > 0 Then
                            .Item("51").Total = DIFERENCIA
                            .Item("51A").Total = 0
                        Else
                            .Item("51").Total = 0
                            .Item("51A").Total = DIFERENCIA
                        End If

                        ' 51 is overridden only when captured, and this does not zero 51A.
                        If .Item("51").Capturado Then '//CALCULO MANUAL
                            If .Item("51").Cap1 <> 0 Then
                                .Item("51").Total = .Item("51").Cap1
                            ElseIf .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            ElseIf .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                        End If

                        ' 51A is overridden by any nonzero Cap value even without Capturado, and
                        ' this does not zero 51.
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Computes tax on annual extra-income concepts 30, 21 and 29 by a marginal rate. It first
    ''' taxes 30 days of salary, then taxes that salary plus the concept's 30-day share, and applies
    ''' the tax increase per unit of added income to the whole concept. For example, daily salary
    ''' 500 gives a base of 15000. A taxable 7300 adds 7300 / 365 * 30 = 600, and if the tax rises
    ''' by 120 the rate is 0.2, so the tax is 7300 * 0.2 = 1460.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first calculator holds the base-salary tax that every comparison subtracts. The
        ' third is reused for concept 21 and then 29, which works because its ISPT is read right
        ' after each calculation.
        Dim CLS_IMPUESTOS86_1 As New CLS_IMPUESTOS
        Dim CLS_IMPUESTOS86_2 As New CLS_IMPUESTOS
        Dim CLS_IMPUESTOS86_3 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim Dias As Integer
                Dim SueldoBase As Double
                Dim SueldoExeso As Double
                Dim GLRO_EXE As Double
                Dim ISR_UNICO_GlroEx As Double
                Dim ISR_ACTUAL_GRAV As Double
                Dim Dia_SB_Ex As Double
                Dim ISR_ACT_OR_GlOy_Ex As Double
                Dim TotISR As Double
                Dim TotISR16 As Double
                Dim TotISR21 As Double
                TotISR16 = 0
                TotISR = 0
                TotISR21 = 0
                Dias = 30

                SueldoBase = mTRABAJADOR.SueldoDiario * Dias

                CLS_IMPUESTOS86_1.CalculoReglamento113SinSubsEmp_(SueldoBase)

                ' Concept 30 adds tax only when its Reglamento is 86.
                If .Item("30").Reglamento = 86 Then
                    ' A captured 51B supplies the concept 30 part from Cap1. The final assignment
                    ' below also replaces the 51B total with Cap1 when it is captured.
                    If .Item("51B").Capturado Then
                        TotISR = .Item("51B").Cap1
                    Else
                        ' The taxable part of concept 30 is its total minus the exempt amount held
                        ' in EX30.
                        GLRO_EXE = .Item("30").Total - .Item("EX30").Total
                        Dia_SB_Ex = (GLRO_EXE / 365) * Dias
                        SueldoExeso = SueldoBase + Dia_SB_Ex

                        CLS_IMPUESTOS86_2.CalculoReglamento113SinSubsEmp_(SueldoExeso)
                        ISR_ACT_OR_GlOy_Ex = CLS_IMPUESTOS86_2.ISPT - CLS_IMPUESTOS86_1.ISPT

                        ' A zero added share would divide by zero, so the tax is set to 0 instead.
                        If Dia_SB_Ex <> 0 Then
                            ISR_ACTUAL_GRAV = (ISR_ACT_OR_GlOy_Ex / Dia_SB_Ex)
                            TotISR = GLRO_EXE * ISR_ACTUAL_GRAV
                        Else
                            TotISR = 0
                        End If

                        ' A nonzero captured annual adjustment in 890Z or 590Z cancels the concept
                        ' 30 tax. VB's And and Or evaluate both sides, so both items are read
                        ' every time.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            TotISR = 0
                        End If

                    End If
                Else
                    TotISR = 0
                End If


                '////<-- gravado
                If .Item("21").Reglamento = 86 Then
                    ' Concept 21 follows the same steps, with its exempt part taken from EX21.
                    ISR_UNICO_GlroEx = .Item("21").Total - .Item("EX21").Total ' GRAVADO
                    Dia_SB_Ex = (ISR_UNICO_GlroEx / 365) * Dias 'ISR GRA 
                    SueldoExeso = SueldoBase + Dia_SB_Ex
                    CLS_IMPUESTOS86_3.CalculoReglamento113SinSubsEmp_(SueldoExeso)
                    ISR_ACT_OR_GlOy_Ex = CLS_IMPUESTOS86_3.ISPT - CLS_IMPUESTOS86_1.ISPT
                    If Dia_SB_Ex <> 0 Then
                        ISR_ACTUAL_GRAV = (ISR_ACT_OR_GlOy_Ex / Dia_SB_Ex)
                        TotISR21 = ISR_UNICO_GlroEx * ISR_ACTUAL_GRAV
                    Else
                        TotISR21 = 0
                    End If
                Else
                    TotISR21 = 0
                End If

                '////<-- gravado
                If .Item("29").Reglamento = 86 Then
                    ' Concept 29 uses its whole total as taxable, with no exempt part subtracted.
                    ISR_UNICO_GlroEx = .Item("29").Total
                    Dia_SB_Ex = (ISR_UNICO_GlroEx / 365) * Dias 'ISR GRA 
                    SueldoExeso = SueldoBase + Dia_SB_Ex
                    CLS_IMPUESTOS86_3.CalculoReglamento113SinSubsEmp_(SueldoExeso)
                    ISR_ACT_OR_GlOy_Ex = CLS_IMPUESTOS86_3.ISPT - CLS_IMPUESTOS86_1.ISPT
                    If Dia_SB_Ex <> 0 Then
                        ISR_ACTUAL_GRAV = (ISR_ACT_OR_GlOy_Ex / Dia_SB_Ex)
                        TotISR16 = ISR_UNICO_GlroEx * ISR_ACTUAL_GRAV
                    Else
                        TotISR16 = 0
                    End If
                Else
                    TotISR16 = 0
                End If

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' The three parts are summed and floored at zero.
                    .Item("51B").Total = TotISR + TotISR16 + TotISR21
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

                ' In a period that is special but not IsEspecial2, the ordinary tax concepts are
                ' cleared, leaving only 51B from this routine.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SELMERO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    '"51xx" 
    Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 mSALDOS As CLS_SALDOS_COLLECTION)
        ' Sets 51C from PGR3 times the average tax rate of a month's salary. A negative result is
        ' moved to concept 800 as a positive amount.
        Dim mISPT_PR1 As Double = 0
        Dim mISPT = New CLS_IMPUESTOS
        Try
            ' Captured 51C takes the first nonzero Cap, or 0, and the routine returns without
            ' computing a rate.
            With mCONCEPTOS("51C")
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
                    Exit Function
                End If

                ' The month is the one containing the period's start date, so a daily salary of
                ' 400 in a 31-day month gives a base of 12400.
                Dim Diasmes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim sueldo_base = mTRABAJADOR.SueldoDiario * Diasmes
                mISPT.CalculoReglamento113SinSubsEmp_(sueldo_base)
                ' The average rate is the tax divided by the base. A zero daily salary makes this
                ' Double division give NaN or Infinity rather than an exception.
                mISPT_PR1 = mISPT.ISPT / sueldo_base 'Tasa promedio

                Dim PGR3 = mCONCEPTOS("PGR3").Total
                ' With PGR3 2000 and a rate of 0.08, R51D is 160 and becomes the 51C total.
                Dim R51D = PGR3 * mISPT_PR1
                If R51D < 0 Then
                    mCONCEPTOS.Item("800").Total = R51D * -1
                    .Total = 0
                Else
                    .Total = R51D
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


#Region "CREDITOS"
    ''' <summary>
    ''' Moves a captured annual adjustment out of 51D. A negative Cap1 becomes a positive 890Z total
    ''' and a positive Cap1 becomes the 590Z total. Only the totals of those concepts are set here;
    ''' their Capturado flags are not changed.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If
                    ' 51D is then fully cleared, including its Capturado flag, so a later pass
                    ' does not move the same amount again.
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0

                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51B takes the first nonzero Cap whether or not it is captured. If all three are zero, its
    ''' total is left as it was.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Sets 51C from a captured Cap1, or otherwise collects the next installment from the worker's
    ''' 51C balances.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim TotalISR As Double
            ' When captured, only Cap1 counts: a zero Cap1 gives 0, even if Cap2 or Cap3 is set.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' With no balances collection, the 51C total is left untouched.
                If Not mSALDOS Is Nothing Then 'Traer todos los saldos
                    Dim Registro As CLS_SALDOS
                    For Each Registro In mSALDOS
                        If Registro.ClaveConcepto = "51C" Then
                            ' For each 51C balance record, the remainder is balance minus
                            ' installment. Saldo 1000 with Descuento 300 adds 300 to the total and
                            ' leaves 700. Saldo 200 with Descuento 300 adds the 200 still owed and
                            ' leaves 0.
                            TotalISR = Registro.Saldo - Registro.Descuento
                            With mCONCEPTOS.Item("51C")
                                ' The total accumulates across records and on top of any value it
                                ' already had, but Saldo is overwritten, so with several 51C
                                ' records only the last one's remainder stays.
                                .Total += IIf(TotalISR > 0, Registro.Descuento, Registro.Saldo)
                                mCONCEPTOS.Item("51C").Saldo = IIf(TotalISR > 0, TotalISR, 0)
                            End With
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' 51E takes the first nonzero Cap regardless of Capturado, and keeps its total when all three
    ''' are zero.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' A captured 51B takes Cap1. Exento and Gravado are cleared on every call, captured or not.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '/////////////////////////////
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51C: captured Cap1 becomes the total, and Exento and Gravado are always
    ''' cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '/////////////////////////////
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51D, which d_51D_AjusteAnualIspt also clears when it moves a captured
    ''' amount into 890Z or 590Z.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '/////////////////////////////
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51E: Cap1 is used only when captured, and Exento and Gravado are always
    ''' zeroed.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '/////////////////////////////
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51G is 10 percent of the 01A total, so 10000 gives 1000. No captured value is consulted.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            '//////////////////////////////////////////////////////////
                            Dim ImpHonorario As Double = mCONCEPTOS.Item("01A").Total 'todos los ingresos
                            Dim Impuesto As Double = ImpHonorario * 0.1
                            mCONCEPTOS.Item("51G").Total = Impuesto
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51H: Cap1 when captured, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '/////////////////////////////
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51I: Cap1 when captured, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '/////////////////////////////
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51J is stored as a negative 16 percent of 01A unless captured: 01A 10000 gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '/////////////////////////////
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' The 01A total is read at call time, so it must already be final for this
                    ' period.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51F is two thirds of 51J with the sign flipped: 51J -1600 gives 1066.67. It reads the 51J
    ''' total as it stands, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '/////////////////////////////
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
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
End Namespace
