' Payroll concept calculations for one worker in one period: each function reads and writes
' entries of a concept collection keyed by code, and a captured entry's Cap1, Cap2 or Cap3 takes
' the place of what the code would compute. The perception functions for codes "45", "46" and "50"
' add their taxable parts into "PGR1", which the "51" tax functions read, so they must run first
' for those amounts to be taxed. The regulation functions build "51B" and "51C" from tax-table
' lookups on a monthly wage base, and a later writer of those codes replaces an earlier one. Every
' function catches its own exception and shows it in a message box, which leaves the collection as
' far as the function got; none returns a value.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports JALLEREL_HELP.MODELO_DE_DATOS
Imports JALLEREL_HELP.BASE_DE_DATOS.AccesoDatos

Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "45", rounds it to a whole amount and copies it into "68". It then splits
    ''' the amount into an exempt part ("EX49", added to "EXEN") and a taxable remainder added to
    ''' "PGR1". A capture with non-zero Cap1 is taken as the amount as it stands and skips the type
    ''' tables, the cap, the accumulation and the proration; a capture with zero Cap1 gives zero.
    ''' Without a capture, the amount depends on TipoTrabajador, the month-end flag and the totals
    ''' of "01", "20" and "05".
    ''' </summary>
    Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Tabla de Salarios Minimos
        Dim dblSalarioMinimoMensual As Double
        Dim dblSalarioMinimoMensualExento As Double
        ' Multiplier for the cap on the computed amount: a minimum salary of 100 gives 100 * 15.2
        ' = 1520.
        Dim dblTopeExento As Double = 15.2
        Dim dblFactorValeDespensa As Double
        Dim dblExento As Double
        Dim SumaDias As Integer
        Dim DiasAlta As Integer
        Dim DiasMes As Integer
        Dim DiaCasadaMaternidad As Integer


        ' Per-type multipliers applied to the minimum salary on month-end periods; several types
        ' share the same value.
        Dim B1 As Double = 11.58
        Dim Alta_1_23 As Double = 12.13
        Dim Alta_IV_IX As Double = 12.13
        Dim Alta_II_III As Double = 12.13
        Dim Alta_V_X As Double = 12.13

        Dim Base_IV_IX As Double = 13.23
        Dim Base_I As Double = 14.33
        Dim Base_II_III As Double = 14.33
        Dim Base_V_X As Double = 14.33
        Dim Base_VI_VII As Double = 14.33

        ' FactorVales is set only in the branch for types outside the listed ones. For the listed
        ' types and "CE" it stays 0, so the accumulated part taken from "05" is 0 for them.
        Dim FactorVales As Double
        Dim ValeDespensaDia As Double
        Dim ValeDespensaDiaAcumulado As Double

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            SumaDias = CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total
            DiasMes = PERIODO.Dias

            '-Tabla de Salarios Minimos
            dblSalarioMinimoMensual = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(TRABAJADOR, PERIODO))

            dblSalarioMinimoMensualExento = dblSalarioMinimoMensual * dblTopeExento

            ' Math.Round with no mode uses banker's rounding, so a product ending in exactly .5
            ' goes to the even whole number.
            dblSalarioMinimoMensualExento = Math.Round(dblSalarioMinimoMensualExento, 0)

            With CONCEPTOS("45")
                ' A capture with zero Cap1 forces the amount to 0 rather than falling back to the
                ' computed value.
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        ValeDespensaDia = .Cap1
                    Else
                        ValeDespensaDia = 0.0
                    End If
                Else
                    ' The type tables apply only when PERIODO.IsMesFin is true. In other periods
                    ' these types keep ValeDespensaDia at its initial 0, and with FactorVales also
                    ' 0 they finish at 0. On month-end periods the result is the minimum salary
                    ' times the multiplier, e.g. 100 * 12.13 = 1213, which is under the 1520 cap.
                    If TRABAJADOR.TipoTrabajador.Trim = "SA" And PERIODO.IsMesFin Then
                        ValeDespensaDia = dblSalarioMinimoMensual * Alta_1_23
                    ElseIf TRABAJADOR.TipoTrabajador.Trim = "SAA" And PERIODO.IsMesFin Then
                        ValeDespensaDia = dblSalarioMinimoMensual * Base_I
                    ElseIf TRABAJADOR.TipoTrabajador.Trim = "SAB" And PERIODO.IsMesFin Then
                        ValeDespensaDia = dblSalarioMinimoMensual * Alta_IV_IX
                    ElseIf TRABAJADOR.TipoTrabajador.Trim = "SB" And PERIODO.IsMesFin Then
                        ValeDespensaDia = dblSalarioMinimoMensual * B1
                    ElseIf TRABAJADOR.TipoTrabajador.Trim = "SBA" And PERIODO.IsMesFin Then
                        ValeDespensaDia = dblSalarioMinimoMensual * Alta_II_III
                    ElseIf TRABAJADOR.TipoTrabajador.Trim = "SBB" And PERIODO.IsMesFin Then
                        ValeDespensaDia = dblSalarioMinimoMensual * Alta_V_X
                    ElseIf TRABAJADOR.TipoTrabajador.Trim = "SBD" And PERIODO.IsMesFin Then
                        ValeDespensaDia = dblSalarioMinimoMensual * Base_IV_IX
                    ElseIf TRABAJADOR.TipoTrabajador.Trim = "SBE" And PERIODO.IsMesFin Then
                        ValeDespensaDia = dblSalarioMinimoMensual * Base_II_III
                    ElseIf TRABAJADOR.TipoTrabajador.Trim = "SBF" And PERIODO.IsMesFin Then
                        ValeDespensaDia = dblSalarioMinimoMensual * Base_V_X
                    ElseIf TRABAJADOR.TipoTrabajador.Trim = "SBG" And PERIODO.IsMesFin Then
                        ValeDespensaDia = dblSalarioMinimoMensual * Base_VI_VII
                    End If

                    ' "CE" skips the generic branch and lands on the cap step with 0, and with
                    ' FactorVales at 0 nothing is accumulated for it.
                    If TRABAJADOR.TipoTrabajador.Trim = "CE" Then
                        ValeDespensaDia = 0.0
                        GoTo calcs
                    End If

                    ' Any other type gets (total "01" + total "20") * gPARAMS02.ValesDespensaCp;
                    ' with totals of 5000 and 1000 and a factor of 0.1 this is 600. Types are
                    ' compared after Trim.
                    If TRABAJADOR.TipoTrabajador.Trim <> "SA" And _
                     TRABAJADOR.TipoTrabajador.Trim <> "SAA" And _
                     TRABAJADOR.TipoTrabajador.Trim <> "SAB" And _
                     TRABAJADOR.TipoTrabajador.Trim <> "SB" And _
                     TRABAJADOR.TipoTrabajador.Trim <> "SBA" And _
                     TRABAJADOR.TipoTrabajador.Trim <> "SBB" And _
                     TRABAJADOR.TipoTrabajador.Trim <> "SBD" And _
                     TRABAJADOR.TipoTrabajador.Trim <> "SBE" And _
                     TRABAJADOR.TipoTrabajador.Trim <> "SBF" And _
                     TRABAJADOR.TipoTrabajador.Trim <> "SBG" And _
                     TRABAJADOR.TipoTrabajador.Trim <> "CE" Then

                        FactorVales = gPARAMS02.ValesDespensaCp
                        ValeDespensaDia = (CONCEPTOS("01").Total + CONCEPTOS("20").Total) * FactorVales


                    End If

calcs:
                    ' Only the current amount is clamped to the rounded cap. The accumulated part
                    ' is added afterwards and can push the sum above it.
                    If ValeDespensaDia > dblSalarioMinimoMensualExento Then
                        ValeDespensaDia = dblSalarioMinimoMensualExento
                    End If

                    'calculando Vales de despensa Acumulado
                    If CONCEPTOS("05").Total >= 0 Then
                        ValeDespensaDiaAcumulado = CONCEPTOS("05").Total * FactorVales

                        ' validando que la suma d vales de despensa de los dos procesos (periodo anterior y el actual)
                        ' no supere el limite de salario minimo
                        If ValeDespensaDiaAcumulado > dblSalarioMinimoMensualExento Then
                            ValeDespensaDiaAcumulado = dblSalarioMinimoMensualExento / DiasMes * (CONCEPTOS("05").Total / TRABAJADOR.SueldoDiario)
                        End If
                    End If

                    ValeDespensaDia = ValeDespensaDia + ValeDespensaDiaAcumulado

                    ' Applies on month-end periods to types whose first letter is "S". A last
                    ' movement of "A" or "R", dated from the first day of the period's month
                    ' through FechaFinal, prorates the amount by the inclusive days from that
                    ' movement to FechaFinal over the calendar days of the month. Example: 900, a
                    ' movement on the 21st and a period ending on the 30th of a 30-day month give
                    ' DiasAlta 10 and 900 / 30 * 10 = 300.
                    If Mid(TRABAJADOR.TipoTrabajador, 1, 1) = "S" And PERIODO.IsMesFin Then
                        If (TRABAJADOR.UltimoMovimiento = "A" Or TRABAJADOR.UltimoMovimiento = "R") And (TRABAJADOR.FechaUltimoMov >= CDate("1/" & PERIODO.FechaInicial.Month & "/" & PERIODO.FechaInicial.Year)) And TRABAJADOR.FechaUltimoMov <= PERIODO.FechaFinal Then
                            ' DateDiff by DayOfYear gives the day difference, and adding 1 counts
                            ' both the movement day and the final day.
                            DiasAlta = DateDiff(DateInterval.DayOfYear, TRABAJADOR.FechaUltimoMov, PERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            ValeDespensaDia = ValeDespensaDia / Date.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month) * DiasAlta
                        End If

                    End If

                End If

                'calculo mio
                If (ValeDespensaDia - Fix(CDec(ValeDespensaDia))) > 0.5 Then
                    ValeDespensaDia = Fix(CDec(ValeDespensaDia)) + 1
                Else
                    ValeDespensaDia = Fix(CDec(ValeDespensaDia))
                End If
                'calculo mio-fin

                .Total = ValeDespensaDia

            End With

            ' "68" carries the same rounded amount as "45".
            CONCEPTOS("68").Total = ValeDespensaDia

            'Salario Minimoo mensual exento dividido entre 2 - (Salario minimo mensual * 30.4 / 2)
            dblSalarioMinimoMensualExento = dblSalarioMinimoMensual * 30.4 / 2

            'Validando si el salario que gana el trabajador es menor al exento
            If CONCEPTOS("45").Total <= dblSalarioMinimoMensualExento Then
                dblExento = CONCEPTOS("45").Total
            Else
                dblExento = dblSalarioMinimoMensualExento
            End If
            CONCEPTOS("EX49").Total = dblExento

            CONCEPTOS("EXEN").Total += CONCEPTOS("EX49").Total
            CONCEPTOS("PGR1").Total += CONCEPTOS("45").Total - CONCEPTOS("EX49").Total


            'Calculando Excento
            CONCEPTOS("49").Exento = dblExento
            CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento

        Catch ex As Exception
            ' The message names the worker key; concepts already written before the failure keep
            ' their new values.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "46": a non-zero Cap1 is a day count paid at 40% of SueldoDiario, so 3 days at 300
    ''' give 360. Otherwise the first non-zero of Cap2 or Cap3 is taken as the amount, and with all
    ''' three at zero the existing Total is kept. Capturado is not checked. The whole total is added
    ''' to "PGR1" and marked fully taxable.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("46").Cap1 <> 0.0 Then
                CONCEPTOS("46").Total = TRABAJADOR.SueldoDiario * 0.4 * CONCEPTOS("46").Cap1
            ElseIf CONCEPTOS("46").Cap2 <> 0.0 Then
                CONCEPTOS("46").Total = CONCEPTOS("46").Cap2
            ElseIf CONCEPTOS("46").Cap3 <> 0.0 Then
                CONCEPTOS("46").Total = CONCEPTOS("46").Cap3
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("46").Total

            'Calculando Excento
            CONCEPTOS("46").Exento = 0.0
            CONCEPTOS("46").Gravado = CONCEPTOS("46").Total - CONCEPTOS("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

   
    ''' <summary>
    ''' Concept "50" takes the first non-zero of Cap1, Cap2 and Cap3 as its amount and keeps the
    ''' existing Total when all are zero. It adds the amount in full to "PGR1" and treats all of it
    ''' as taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("50").Cap1 <> 0.0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap1
            ElseIf CONCEPTOS("50").Cap2 <> 0.0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap2
            ElseIf CONCEPTOS("50").Cap3 <> 0.0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap3
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("50").Total


            'Calculando Excento
            CONCEPTOS("50").Exento = 0.0
            CONCEPTOS("50").Gravado = CONCEPTOS("50").Total - CONCEPTOS("50").Exento


        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Tax on "PGR1" from the period's named table: IMP1 holds the tax and CRED the subsidy, both
    ''' from CLS_IMPUESTOS. A positive difference goes to "51"; a negative one is stored as it is,
    ''' negative, in "51A"; the other code is set to 0. A difference of exactly zero leaves both
    ''' "51" and "51A" as they were. Captures then override, and because "51A" is checked last,
    ''' capturing both ends with "51A" at its captured value and "51" at 0.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim pgr1 As Double
            Dim subs As Double
            Dim cred As Double
            Dim imp1 As Double = 0.0
            Dim aux51 As Double

            pgr1 = CONCEPTOS("PGR1").Total
            imp1 = 0.0
            subs = 0.0
            'calculando ISPT
            If pgr1 > 0.0 Then
                imp1 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, pgr1)
                subs = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, pgr1)
            End If

            CONCEPTOS("IMP1").Total = imp1
            CONCEPTOS("CRED").Total = subs

            aux51 = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            If aux51 > 0.0 Then
                CONCEPTOS("51").Total = aux51
                CONCEPTOS("51A").Total = 0
            ElseIf aux51 < 0.0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = aux51
            End If

            'Si tiene captura en 51
            '******************************************************************************************************
            With CONCEPTOS("51")
                ' A capture here zeroes "51A"; when all Cap fields are zero, "51" keeps the
                ' computed value.
                If .Capturado Then
                    CONCEPTOS("51A").Total = 0
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    End If

                End If
            End With

             'Si tiene captura en 51A
            '******************************************************************************************************
            With CONCEPTOS("51A")
                If .Capturado Then
                    CONCEPTOS("51").Total = 0
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly tax for "51"/"51A", built from three tables, with the month's earlier results taken
    ''' from ANUALES. A captured "51" cuts everything short: its first non-zero Cap becomes the
    ''' total, and IMP1, SUBN, CRED and "51A" are left untouched. Otherwise the income is brought to
    ''' a 30-day monthly base and taxed. The tax is then either scaled back to the days worked, in
    ''' the first period of the month, or reduced by what was already accumulated in the month.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Rango As CLS_TABLAS_IMPUESTOS
            Dim RangoSubs As CLS_TABLAS_IMPUESTOS
            Dim RangoCuota As CLS_TABLAS_IMPUESTOS

            Dim PgrAux As Double
            Dim CuotaFija As Double
            Dim LimiteInf As Double
            Dim ExcedenteS As Double
            Dim ExcedenteC As Double
            Dim ExcedenteSs As Double

            Dim Impuesto As Double
            Dim ApoyoE As Double
            Dim ApoyoD As Double
            Dim ApoEx As Double
            Dim Subs As Double
            Dim Cred As Double
            Dim AuxAnual As Double

            Dim CuotaFijaS As Double

            Dim DiasVig As Double
            Dim DiasPen As Double
            Dim DiasP As Double
            Dim DvigAcun As Double

            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0.0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0.0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0.0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            Else
                ' Days in the period are DVIG + DIAS + DPEND. DvigAcun is the same sum from the
                ' month's accumulations and feeds only the rescale near the end.
                DiasVig = CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total
                DvigAcun = ANUALES("DVIG").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual + ANUALES("DIAS").AcumuladoMensual

                ' At month start the income is projected to 30 days, so "PGR1" of 4500 over 15
                ' days gives 9000. Later periods add the month's accumulated "PGR1" instead of
                ' projecting. With zero days the base is 0.
                If PERIODO.IsMesInicio Then
                    If DiasVig > 0.0 Then
                        PgrAux = CONCEPTOS("PGR1").Total / DiasVig * 30
                    Else
                        PgrAux = 0.0
                    End If

                Else
                    PgrAux = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual

                End If

                ' A captured "PGR1" replaces its total and is always projected to 30 days, even
                ' outside month start, which discards the accumulated base.
                If CONCEPTOS("PGR1").Capturado Then
                    If CONCEPTOS("PGR1").Cap1 <> 0.0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    ElseIf CONCEPTOS("PGR1").Cap2 <> 0.0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                    ElseIf CONCEPTOS("PGR1").Cap3 <> 0.0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                    End If

                    If DiasVig > 0.0 Then
                        PgrAux = CONCEPTOS("PGR1").Total / DiasVig * 30
                    Else
                        PgrAux = 0.0
                    End If
                End If

                'Tabla de Impuestos
                Rango = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PgrAux)
                RangoSubs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PgrAux)
                RangoCuota = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PgrAux)


                LimiteInf = Rango.LimiteInferior
                CuotaFija = Rango.CuotaFija
                ExcedenteS = Rango.Excedente / 100

                ' The bracket tax is (base - lower limit) * rate + fixed fee: base 9000, limit
                ' 8000, rate 10% and fee 500 give 600. At month start this becomes 600 / 30 * 15 =
                ' 300 for 15 days; in later periods it is 600 minus the IMP1 already accumulated
                ' this month.
                ApoyoD = ((PgrAux - LimiteInf) * ExcedenteS) + CuotaFija
                If PERIODO.IsMesInicio Then
                    CONCEPTOS("IMP1").Total = ApoyoD / 30 * DiasVig

                Else
                    CONCEPTOS("IMP1").Total = ApoyoD - ANUALES("IMP1").AcumuladoMensual
                End If

                ' LimiteInf now holds the subsidy bracket's lower limit. The product below
                ' multiplies the tax bracket's rate ExcedenteS by the subsidy bracket's rate
                ' ExcedenteSs.
                LimiteInf = RangoSubs.LimiteInferior
                CuotaFijaS = RangoSubs.CuotaFija
                ExcedenteSs = RangoSubs.Excedente / 100
                ApoEx = ((PgrAux - LimiteInf) * ExcedenteS * ExcedenteSs) + CuotaFijaS
                ' SUBN works out to ApoEx * (1 - gPARAMS02.FactorSubcidio). At month start it is
                ' prorated by days; in later periods it is reduced by TRABAJADOR.SUBN_anterior
                ' rather than by an ANUALES accumulation.
                Subs = ApoEx * gPARAMS02.FactorSubcidio
                If PERIODO.IsMesInicio Then
                    CONCEPTOS("SUBN").Total = ((PgrAux - LimiteInf) * ExcedenteS * ExcedenteSs + CuotaFijaS - Subs) / 30 * DiasVig
                Else
                    CONCEPTOS("SUBN").Total = (PgrAux - LimiteInf) * ExcedenteS * ExcedenteSs + CuotaFijaS - Subs - TRABAJADOR.SUBN_anterior
                End If

                ' CRED is the fixed amount of the credit bracket, prorated at month start or
                ' reduced by the accumulated CRED later. A captured CRED replaces it before the
                ' net is taken.
                Cred = RangoCuota.CuotaFija
                If PERIODO.IsMesInicio Then
                    CONCEPTOS("CRED").Total = Cred / 30 * DiasVig
                Else
                    CONCEPTOS("CRED").Total = Cred - ANUALES("CRED").AcumuladoMensual
                End If

                If CONCEPTOS("CRED").Capturado Then
                    If CONCEPTOS("CRED").Cap1 <> 0.0 Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                    ElseIf CONCEPTOS("CRED").Cap2 <> 0.0 Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
                    ElseIf CONCEPTOS("CRED").Cap3 <> 0.0 Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
                    End If
                End If

                ' The net subtracts "SUBS" and "CRED" from IMP1. "SUBS" is read as it stands in
                ' the collection and is not set here, and the SUBN computed above does not enter
                ' the net.
                AuxAnual = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)
                ' A positive net goes to "51". Otherwise both codes start at 0 and the net goes to
                ' "51A", with two cases outside month start. Without prior ISR and prior PGR1, the
                ' net is rescaled by (DiasVig + DvigAcun) / 30. With prior ISR, the month's
                ' accumulated "51" is reversed into "51" and "51A" takes the rest: accumulated 200
                ' and a net of -50 give "51" = -200 and "51A" = -50 - (-200) = 150.
                If AuxAnual > 0.0 Then
                    CONCEPTOS("51").Total = AuxAnual
                    CONCEPTOS("51A").Total = 0
                Else
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = 0
                    If PERIODO.IsMesInicio Then
                        CONCEPTOS("51A").Total = AuxAnual
                    Else
                        If TRABAJADOR.ISR_anterior = 0.0 Then
                            If TRABAJADOR.PGR1_anterior = 0.0 Then
                                AuxAnual = AuxAnual / 30 * (DiasVig + DvigAcun)
                            End If
                            CONCEPTOS("51A").Total = AuxAnual
                        Else
                            CONCEPTOS("51").Total = (ANUALES("51").AcumuladoMensual * -1)
                            CONCEPTOS("51A").Total = AuxAnual - CONCEPTOS("51").Total

                        End If
                    End If

                End If

                ' A captured "51A" is applied last and replaces the computed value. "51" is not
                ' zeroed here, unlike in d_51_ISPT_SegunTabla.
                If CONCEPTOS("51A").Capturado Then
                    If CONCEPTOS("51A").Cap1 <> 0.0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                    ElseIf CONCEPTOS("51A").Cap2 <> 0.0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                    ElseIf CONCEPTOS("51A").Cap3 <> 0.0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    'ISR de la Gratificacion
    Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMesAnt As Integer = 30
            Dim SueldoDiarioAnt As Double = 0.0
            Dim AjusteAnualAnt As Double
            ' Despite the name, this is the monthly wage: SueldoDiario times a fixed 30 days. The
            ' other regulation methods use the calendar days of the period's month instead.
            Dim SueldoDiario As Double = mTRABAJADOR.SueldoDiario * DiasMesAnt
            Dim TablaImpuestosAnterior As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim TablaImpuestosActual As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim TablaImpuestosFinal As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim SueldoGravanteAnterior As Double
            Dim AjusteReglamentoAnterior As Double
            Dim ImpuestoAnterior As Double
            Dim TasaReglAnterior As Double
            Dim AjusteReglamento1 As Double
            Dim AjusteReglamento2 As Double
            Dim SueldoGravanteFinal As Double
            Dim AjusteReglamentoFinal As Double
            Dim ImpuestoFinal As Double
            Dim TasaReglFinal As Double
            Dim AjusteReglamentoTOTAL As Double
            Dim ImpuestoNuevo As Double = 0.0

            ' Calculando el impuesto del sueldo diario por el numero de dias del mes
            TablaImpuestosAnterior.CalculoReglamento113_(SueldoDiario)

            'Si el concepto Ajuste del Reglamento del salario Gravado del aguinaldo fue  capturado se usa el monto capturado
            If CONCEPTOS("30").Reglamento = 86 Then
                ' A captured "51B" supplies the "30" part directly from Cap1 and jumps past its
                ' calculation; the "21" part is still computed and added.
                If CONCEPTOS("51B").Capturado Then
                    AjusteReglamento1 = CONCEPTOS("51B").Cap1
                    GoTo salta1
                End If


                'Sacando el sueldo gravable para calcular el ajuste del reglamento, restando el aguinaldo exento
                SueldoGravanteAnterior = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total

                'Calculando el ajuste del aguinaldo por dias trabajados
                AjusteReglamentoAnterior = SueldoGravanteAnterior / 365 * DiasMesAnt

                'Calculando el sueldo diario del mes anterior mas el ajuste del reglamento
                SueldoDiarioAnt = SueldoDiario + AjusteReglamentoAnterior

                'Calculando el impuesto del sueldo sumando el ajuste del sueldo
                TablaImpuestosActual.CalculoReglamento113_(SueldoDiarioAnt)

                'Calculando primera nua 
                ImpuestoNuevo = TablaImpuestosActual.ISPT - TablaImpuestosAnterior.ISPT
                ' A zero share, meaning no taxable amount, gives a zero adjustment instead of a
                ' division by zero.
                If AjusteReglamentoAnterior <> 0.0 Then
                    TasaReglAnterior = ImpuestoNuevo / AjusteReglamentoAnterior
                    AjusteReglamento1 = SueldoGravanteAnterior * TasaReglAnterior
                Else
                    AjusteReglamento1 = 0.0
                End If
salta1:
            Else
                AjusteReglamento1 = 0.0
            End If

            '*********************************************************************************************************
            If CONCEPTOS("21").Reglamento = 86 Then
                'Sacando el sueldo gravable para calcular el ajuste del reglamento, restando el aguinaldo exento
                SueldoGravanteFinal = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total

                'Calculando el ajuste del aguinaldo por dias trabajados
                AjusteReglamentoFinal = SueldoGravanteFinal / 365 * DiasMesAnt

                'Calculando el sueldo diario del mes anterior mas el ajuste del reglamento
                SueldoDiarioAnt = SueldoDiario + AjusteReglamentoFinal

                'Calculando el impuesto del sueldo sumando el ajuste del sueldo
                TablaImpuestosFinal.CalculoReglamento113_(SueldoDiarioAnt)

                'Calculando primera nua 
                ImpuestoNuevo = TablaImpuestosFinal.ISPT - TablaImpuestosAnterior.ISPT
                If AjusteReglamentoFinal <> 0.0 Then
                    TasaReglFinal = ImpuestoNuevo / AjusteReglamentoFinal
                    AjusteReglamento2 = SueldoGravanteFinal * TasaReglFinal
                Else
                    AjusteReglamento2 = 0.0
                End If
            Else
                AjusteReglamento2 = 0.0
            End If

            'Calculando el ajuste semestra tomando en cuenta el impuesto anterior y actual
            CONCEPTOS("51B").Total = AjusteReglamento1 + AjusteReglamento2

            ' The zeroing comes after "51B" is set, so in these special periods "51B" keeps its
            ' value while "51", "51A", IMP1 and CRED become 0.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("51").Total = 0
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same marginal-rate adjustment to concept "25" alone. Its full total counts as
    ''' taxable, with no exempt subtracted; the share is total / 365 * 30.4; the monthly wage uses
    ''' the calendar days of the period's start month. It overwrites "51B", so running it after
    ''' d_51x_REGLAMENTO_86_ replaces that result. It has no capture or special-period handling.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMesAnt As Integer
            Dim SueldoDiarioAnt As Double = 0.0
            Dim AjusteAnualAnt As Double
            Dim SueldoDiario As Double
            Dim TablaImpuestosAnterior As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim TablaImpuestosActual As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim TablaImpuestosFinal As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim SueldoGravanteAnterior As Double
            Dim AjusteReglamentoAnterior As Double
            Dim ImpuestoAnterior As Double
            Dim TasaReglAnterior As Double
            Dim AjusteReglamento1 As Double

            ' A February start gives 28 or 29 days, so the baseline wage changes with the month.
            DiasMesAnt = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SueldoDiario = mTRABAJADOR.SueldoDiario * DiasMesAnt

            ' Calculando el impuesto del sueldo diario por el numero de dias del mes
            TablaImpuestosAnterior.CalculoReglamento113_(SueldoDiario)

            'Si el concepto Ajuste del Reglamento del salario Gravado del aguinaldo fue  capturado se usa el monto capturado
            If CONCEPTOS("25").Reglamento = 86 Then
                'Sacando el sueldo gravable para calcular el ajuste del reglamento, restando el aguinaldo exento
                SueldoGravanteAnterior = CONCEPTOS("25").Total

                'Calculando el ajuste del aguinaldo por dias trabajados
                AjusteReglamentoAnterior = SueldoGravanteAnterior / 365 * 30.4

                'Calculando el sueldo diario del mes anterior mas el ajuste del reglamento
                SueldoDiarioAnt = SueldoDiario + AjusteReglamentoAnterior

                'Calculando el impuesto del sueldo sumando el ajuste del sueldo
                TablaImpuestosActual.CalculoReglamento113_(SueldoDiarioAnt)

                'Calculando primera nua 
                ImpuestoAnterior = TablaImpuestosActual.ISPT - TablaImpuestosAnterior.ISPT
                If AjusteReglamentoAnterior <> 0.0 Then
                    TasaReglAnterior = ImpuestoAnterior / AjusteReglamentoAnterior
                    AjusteReglamento1 = SueldoGravanteAnterior * TasaReglAnterior
                Else
                    AjusteReglamento1 = 0.0
                End If
            Else
                AjusteReglamento1 = 0.0
            End If

            CONCEPTOS("51B").Total = AjusteReglamento1
        Catch ex As Exception
            MessageBox.Show("CLS_BRISAVAN.d_51x_REGLAMENTO_86_PTU : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the average tax rate on the monthly wage (ISPT / monthly wage) and applies it to total
    ''' "PGR3", storing the result in "51C". A 9000 wage taxed 900 gives a rate of 0.1, so "PGR3" of
    ''' 2000 gives 200. It takes CLS_TRABAJADOR rather than CLS_TRABAJADORc.
    ''' </summary>
    Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMesAnt As Integer
            Dim SueldoDiario As Double
            Dim TasaImpuesto As Double = 0.0

            Dim ImpuestoNuevo As Double
            Dim TablaISPT As CLS_IMPUESTOS

            ' Calculando la tabla de impuestos y subsidios   

            DiasMesAnt = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SueldoDiario = mTRABAJADOR.SueldoDiario * DiasMesAnt

            TablaISPT = New CLS_IMPUESTOS
            TablaISPT.CalculoReglamento113_(SueldoDiario)

            TasaImpuesto = TablaISPT.ISPT / SueldoDiario
            Dim AjusteDiasGratificacion As Double = CONCEPTOS("PGR3").Total
            ImpuestoNuevo = AjusteDiasGratificacion * TasaImpuesto

            CONCEPTOS("51C").Total = ImpuestoNuevo

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured "51D" moves its Cap1 into "51B" and zeroes its own total; without a capture
    ''' nothing changes. Since the regulation methods overwrite "51B", this must run after them for
    ''' the captured value to remain.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CON As CLS_CONCEPTO
            CON = mCONCEPTOS("51D")
            If CON.Capturado Then
                mCONCEPTOS("51B").Total = CON.Cap1
                CON.Total = 0.0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Unconditional form of the regulation 86 adjustment. It always computes both the "30" part
    ''' (net of "EX30") and the "21" part (net of "EX21"), without checking Reglamento or captures.
    ''' It uses the calendar days of the month for the wage and 30.4 days for the share, and
    ''' overwrites "51B" with the sum.
    ''' </summary>
    Function d_51B_REGLAMENTO_86(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasMesAnt As Integer
            Dim SueldoDiarioAnt As Double
            Dim AjusteAnualAnt As Double
            Dim SueldoDiario As Double
            Dim TablaImpuestosAnterior As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim TablaImpuestosActual As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim TablaImpuestosFinal As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim SueldoGravanteAnterior As Double
            Dim AjusteReglamentoAnterior As Double
            Dim ImpuestoAnterior As Double
            Dim TasaReglAnterior As Double
            Dim AjusteReglamento1 As Double
            Dim SueldoGravanteFinal As Double
            Dim AjusteReglamentoFinal As Double
            Dim ImpuestoFinal As Double
            Dim TasaReglFinal As Double
            Dim AjusteReglamento2 As Double
            Dim AjusteReglamentoTOTAL As Double
            Dim ImpuestoNuevo As Double

            DiasMesAnt = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            SueldoDiario = TRABAJADOR.SueldoDiario * DiasMesAnt

            ' Calculando el impuesto del sueldo diario por el numero de dias del mes
            TablaImpuestosAnterior.CalculoReglamento113_(SueldoDiario)

            'Sacando el sueldo gravable para calcular el ajuste del reglamento, restando el aguinaldo exento
            SueldoGravanteAnterior = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total

            'Calculando el ajuste del aguinaldo por dias trabajados
            AjusteReglamentoAnterior = SueldoGravanteAnterior / 365 * 30.4

            'Calculando el sueldo diario del mes anterior mas el ajuste del reglamento
            SueldoDiarioAnt = SueldoDiario + AjusteReglamentoAnterior

            'Calculando el impuesto del sueldo sumando el ajuste del sueldo
            TablaImpuestosActual.CalculoReglamento113_(SueldoDiarioAnt)

            'Calculando primera nua 
            ImpuestoNuevo = TablaImpuestosActual.ISPT - TablaImpuestosAnterior.ISPT
            ' A zero share gives a zero adjustment rather than a division by zero.
            If AjusteReglamentoAnterior <> 0.0 Then
                TasaReglAnterior = ImpuestoNuevo / AjusteReglamentoAnterior
                AjusteReglamento1 = SueldoGravanteAnterior * TasaReglAnterior
            Else
                AjusteReglamento1 = 0
            End If


            'calculando para la vacasion
            'Sacando el sueldo gravable para calcular el ajuste del reglamento, restando el aguinaldo exento
            SueldoGravanteAnterior = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total

            'Calculando el ajuste del aguinaldo por dias trabajados
            AjusteReglamentoFinal = SueldoGravanteAnterior / 365 * 30.4

            'Calculando el sueldo diario del mes anterior mas el ajuste del reglamento
            SueldoDiarioAnt = SueldoDiario + AjusteReglamentoFinal

            'Calculando el impuesto del sueldo sumando el ajuste del sueldo
            TablaImpuestosFinal.CalculoReglamento113_(SueldoDiarioAnt)

            'Calculando primera nua 
            ImpuestoNuevo = TablaImpuestosFinal.ISPT - TablaImpuestosAnterior.ISPT
            ' SueldoGravanteAnterior now holds the "21" amount; the first adjustment was already
            ' computed from its earlier value.
            If AjusteReglamentoFinal <> 0.0 Then
                TasaReglFinal = ImpuestoNuevo / AjusteReglamentoFinal
                AjusteReglamento2 = SueldoGravanteAnterior * TasaReglFinal
            Else
                AjusteReglamento2 = 0
            End If

            'Calculando el ajuste semestra tomando en cuenta el impuesto anterior y actual

            CONCEPTOS("51B").Total = AjusteReglamento1 + AjusteReglamento2

        Catch ex As Exception
            MessageBox.Show("CLS_OBBEREN.d_51B_REGLAMENTO_86 : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept "51C" as an instalment: a capture sets it to Cap1, or 0, and skips the balances.
    ''' Otherwise it restarts at 0 and takes, from each balance keyed "51C", the discount when the
    ''' balance exceeds it, else the whole balance. Balance 1000 with discount 300 takes 300 and
    ''' leaves Saldo 700; balance 200 with discount 300 takes 200 and leaves Saldo 0. The reset to 0
    ''' discards any "51C" set earlier by d_51xx_REGLAMENTO_79_.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim DIF As Double
            With mCONCEPTOS("51C")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                    GoTo salir
                Else
                    .Total = 0
                End If
            End With
            ' With no balance collection, the total stays at the 0 set above.
            If mSALDOS Is Nothing Then Exit Function
            For Each SALDO As CLS_SALDOS In mSALDOS
                If SALDO.ClaveConcepto = "51C" Then
                    DIF = SALDO.Saldo - SALDO.Descuento
                    With mCONCEPTOS("51C")
                        ' Several matching balances add up in Total, while Saldo keeps only the
                        ' remainder of the last one.
                        .Total += IIf(DIF > 0, SALDO.Descuento, SALDO.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(DIF > 0, DIF, 0)
                    End With
                End If
            Next

salir:
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

End Class
