' Computes payroll concept amounts for one worker in one period by reading and writing entries of
' a concept collection keyed by code, such as "46", "PGR1", "IMP1", "CRED", "51" and "51A". The
' perception methods set a concept's Total from the first non-zero captured value and split it
' into Exento and Gravado. p_50 and p_56B also add their Total to PGR1, which the "51" tax methods
' read as their base, so if those run after a tax method, that tax omits them. Each tax variant
' writes table tax to IMP1, credit to CRED, and their difference to 51 when positive or to 51A
' when negative, letting captured values override. Month-to-date figures come from the
' AcumuladoMensual of the ANUALES collection, and any exception is shown in a message box instead
' of being raised to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CONSTANTES

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CRYSTAL_VTA : Implements I_FORMULARIO


        ''' <summary>
        ''' Cap1 is multiplied by 40% of the daily salary, Cap2 by the full daily salary, and Cap3
        ''' is taken as the amount, e.g. daily salary 300 with Cap1 = 3 gives 300 * 0.4 * 3 = 360,
        ''' while Cap2 = 3 gives 900. Unlike concepts 50 and 56B, the result is not added to PGR1
        ''' here.
        ''' </summary>
        Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Try
                CONCEPTOS = mCONCEPTOS
                TRABAJADOR = mTRABAJADOR

                ' A zero parameter leaves Total, Exento and Gravado of concept 46 exactly as they
                ' were before the call.
                If gPARAMS02.Subsidio_Incap = 0 Then Exit Function

                With CONCEPTOS("46")
                    ' Cap1 takes precedence over Cap2, and Cap2 over Cap3; when all three are
                    ' zero, Total is not reassigned and the split below uses whatever Total
                    ' already held.
                    If .Cap1 <> 0 Then
                        .Total = TRABAJADOR.SueldoDiario * 0.4 * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = TRABAJADOR.SueldoDiario * .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If

                    ' A parameter of 1 makes the whole Total taxable and any other non-zero value
                    ' makes it fully exempt, so Exento plus Gravado always equals Total, e.g.
                    ' Total 360 with parameter 2 gives Exento 360 and Gravado 0.
                    .Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, .Total)
                    .Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, .Total, 0)
                End With
            Catch ex As Exception
                MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Takes concept 50's amount from the first non-zero capture, adds it to the PGR1 taxable
        ''' base and marks it entirely taxable.
        ''' </summary>
        Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

            Dim SUELDO_NORMAL As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim VACACIONES, TOTAL, PRIMA_VACACIONAL As Double
            Try
                CONCEPTOS = mCONCEPTOS

                With CONCEPTOS("50")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                End With

                ' The addition is cumulative, so each call adds concept 50's Total to PGR1 again;
                ' running it twice in one calculation counts the amount twice in the tax base.
                With CONCEPTOS("PGR1")
                    .Total += CONCEPTOS("50").Total
                End With

                With CONCEPTOS("50")
                    ' With Exento fixed at zero, Gravado always equals Total.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Follows the same capture, PGR1 accumulation and fully-taxable split as p_50, for concept
        ''' 56B; the extra collections passed in are not read.
        ''' </summary>
        Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                CONCEPTOS = mCONCEPTOS

                With CONCEPTOS("56B")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                End With

                With CONCEPTOS("PGR1")
                    .Total += CONCEPTOS("56B").Total
                End With

                With CONCEPTOS("56B")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            Catch ex As Exception
                MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 51B from captured Cap1 or, otherwise, from concepts 08A, 31 and 31A whose
        ''' Reglamento is 86. Each amount is turned into a monthly share, the table tax on monthly
        ''' salary plus that share is compared with the tax on salary alone, and the extra tax per
        ''' peso is applied to the whole amount. For example, 36500 gives 36500 / 365 * 30.4 = 3040;
        ''' if the tax difference is 456, the rate is 0.15 and the result is 5475.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Dim BASE As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim DIAS_DEL_MES As Integer
            Dim SUELDO_MENSUAL As Double
            Dim SUELDO_NORMAL As Double

            Dim IMPUESTO_SOBRE_SUELDO_NORMAL, SUELDO_NORMAL_MAS_PAGO As Double
            Dim EXTRAORDINARIO_POR_DIA As Double
            Dim PASIVO_POR_DIA As Double
            Dim TOTAL_EN_EL_MES As Double
            Dim TASA_POR_PESO As Double
            Dim IMPUESTO_SOBRE_LOS_PAGOS As Double
            Dim PTU_DEL_MES As Double

            Dim TABLA08A As New CLS_IMPUESTOS
            Dim OBJETO_IMPUESTO_NORMAL As New CLS_IMPUESTOS
            Dim TABLA31 As New CLS_IMPUESTOS

            Try
                CONCEPTOS = mCONCEPTOS
                DIAS_DEL_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly salary is always 30 daily salaries, whatever the month's length,
                ' e.g. 300 per day gives 9000.
                SUELDO_MENSUAL = mTRABAJADOR.SueldoDiario * 30
                PASIVO_POR_DIA = 0
                EXTRAORDINARIO_POR_DIA = 0

                ' TABLA08A holds the tax on the monthly salary alone; its ISPT is the baseline
                ' subtracted in each of the three branches below, so this must run before them.
                TABLA08A.CalculoReglamento113_(SUELDO_MENSUAL)

                ' When 51B is captured, Cap1 becomes its Total even if Cap1 is zero, and none of
                ' the calculation below runs.
                If CONCEPTOS("51B").Capturado Then
                    CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
                Else
                    If CONCEPTOS("08A").Reglamento = 86 Then
                        PTU_DEL_MES = CONCEPTOS("08A").Total
                        TOTAL_EN_EL_MES = (PTU_DEL_MES / 365) * 30.4
                        SUELDO_NORMAL_MAS_PAGO = SUELDO_MENSUAL + TOTAL_EN_EL_MES
                        OBJETO_IMPUESTO_NORMAL.CalculoReglamento113_(SUELDO_NORMAL_MAS_PAGO)
                        ' Only the tax caused by adding the monthly share is kept, as the
                        ' difference between the two table results.
                        IMPUESTO_SOBRE_LOS_PAGOS = (OBJETO_IMPUESTO_NORMAL.ISPT - TABLA08A.ISPT)

                        ' A zero amount gives a zero monthly share, and this branch avoids
                        ' dividing by it.
                        If TOTAL_EN_EL_MES <> 0 Then
                            TASA_POR_PESO = IMPUESTO_SOBRE_LOS_PAGOS / TOTAL_EN_EL_MES
                            ' The 08A result is stored apart from the 31 and 31A results, which
                            ' are summed into PASIVO_POR_DIA; all end up added together at the
                            ' end.
                            EXTRAORDINARIO_POR_DIA = (PTU_DEL_MES * TASA_POR_PESO)
                        Else
                            EXTRAORDINARIO_POR_DIA = 0
                        End If
                    Else
                        EXTRAORDINARIO_POR_DIA = 0
                    End If

                    If CONCEPTOS("31").Reglamento = 86 Then
                        ' For concept 31 only the part not covered by the EX31 Total is taxed,
                        ' e.g. 31 = 20000 and EX31 = 5000 give 15000.
                        PTU_DEL_MES = (CONCEPTOS("31").Total - CONCEPTOS("EX31").Total)
                        TOTAL_EN_EL_MES = (PTU_DEL_MES / 365) * 30.4
                        SUELDO_NORMAL_MAS_PAGO = SUELDO_MENSUAL + TOTAL_EN_EL_MES
                        OBJETO_IMPUESTO_NORMAL.CalculoReglamento113_(SUELDO_NORMAL_MAS_PAGO)
                        IMPUESTO_SOBRE_LOS_PAGOS = (OBJETO_IMPUESTO_NORMAL.ISPT - TABLA08A.ISPT)

                        If TOTAL_EN_EL_MES <> 0 Then
                            TASA_POR_PESO = IMPUESTO_SOBRE_LOS_PAGOS / TOTAL_EN_EL_MES
                            PASIVO_POR_DIA = PASIVO_POR_DIA + (PTU_DEL_MES * TASA_POR_PESO)
                        Else
                            PASIVO_POR_DIA = PASIVO_POR_DIA + 0
                        End If
                    Else
                        PASIVO_POR_DIA = PASIVO_POR_DIA + 0
                    End If

                    If CONCEPTOS("31A").Reglamento = 86 Then
                        ' Concept 31A is taken at its full Total, with no exempt part subtracted.
                        PTU_DEL_MES = (CONCEPTOS("31A").Total)
                        TOTAL_EN_EL_MES = (PTU_DEL_MES / 365) * 30.4
                        SUELDO_NORMAL_MAS_PAGO = SUELDO_MENSUAL + TOTAL_EN_EL_MES
                        OBJETO_IMPUESTO_NORMAL.CalculoReglamento113_(SUELDO_NORMAL_MAS_PAGO)
                        IMPUESTO_SOBRE_LOS_PAGOS = (OBJETO_IMPUESTO_NORMAL.ISPT - TABLA08A.ISPT)

                        If TOTAL_EN_EL_MES <> 0 Then
                            TASA_POR_PESO = IMPUESTO_SOBRE_LOS_PAGOS / TOTAL_EN_EL_MES
                            PASIVO_POR_DIA = PASIVO_POR_DIA + (PTU_DEL_MES * TASA_POR_PESO)
                        Else
                            PASIVO_POR_DIA = PASIVO_POR_DIA + 0
                        End If
                    Else
                        PASIVO_POR_DIA = PASIVO_POR_DIA + 0
                    End If

                    ' The combined result is floored at zero, so a negative tax difference never
                    ' produces a negative 51B.
                    CONCEPTOS("51B").Total = (PASIVO_POR_DIA) + (EXTRAORDINARIO_POR_DIA)
                    If CONCEPTOS("51B").Total < 0 Then CONCEPTOS("51B").Total = 0

                End If
            Catch ex As Exception
                MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Uses the PGR1 Total directly as the base and looks up both tax and credit in the table
        ''' named by the period's Tabla_Ispt, with no projection or month-to-date accumulation. The
        ''' net of IMP1 minus CRED goes to 51 or 51A, and captured values then override.
        ''' </summary>
        Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Dim BASE As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim IMPUESTO, IMPUESTO_DIF, CREDITO As Double
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc

            Try
                TRABAJADOR = mTRABAJADOR
                CONCEPTOS = mCONCEPTOS
                PERIODO = mPERIODO
                BASE = CONCEPTOS("PGR1").Total

                IMPUESTO = 0
                CREDITO = 0
                ' A base of zero or less leaves both amounts at zero, so IMP1 and CRED are written
                ' as zero.
                If BASE > 0 Then
                    IMPUESTO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE)
                    CREDITO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE)
                End If

                CONCEPTOS("IMP1").Total = IMPUESTO
                CONCEPTOS("CRED").Total = CREDITO
                IMPUESTO_DIF = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
                ' For example, IMP1 500 and CRED 200 give 51 = 300 and 51A = 0, while IMP1 100 and
                ' CRED 250 give 51A = -150, so 51A carries a negative value. When the difference
                ' is exactly zero, neither 51 nor 51A is written and both keep their previous
                ' Totals.
                If IMPUESTO_DIF > 0 Then
                    CONCEPTOS("51").Total = IMPUESTO_DIF
                    CONCEPTOS("51A").Total = 0
                ElseIf IMPUESTO_DIF < 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = IMPUESTO_DIF
                End If

                ' A captured 51 clears 51A and takes the first non-zero of Cap1, Cap2 and Cap3; if
                ' all are zero, 51 keeps its calculated value.
                If CONCEPTOS("51").Capturado Then
                    CONCEPTOS("51A").Total = 0
                    If CONCEPTOS("51").Cap1 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                    ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                    End If
                End If

                ' Checked after 51, so when both are captured, 51 ends at zero and 51A keeps its
                ' captured amount.
                If CONCEPTOS("51A").Capturado Then
                    CONCEPTOS("51").Total = 0
                    If CONCEPTOS("51A").Cap1 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                    ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                    ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SegunTabla (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works in days from DVIG, SEPD, DPEND, DVAC and DIASC minus DAUS. At month end the base
        ''' is the month's accumulated PGR1 plus this period's PGR1, and the tax already withheld is
        ''' subtracted. Otherwise the period's income is scaled to DiasProyecta days, taxed as a
        ''' month, and the tax is scaled back to the period's days. Credit comes from the TABLA115
        ''' fixed amount scaled the same way.
        ''' </summary>
        Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim BASE As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CONCEPTOS_TASA_ACUMULA, TASA_NUEVA_MENSUAL As Double
            Dim CUOTA_FIJA, DIAS_PROYECTADOS, IMPUESTO_SIN_CUOTA_FIJA As Double
            Dim TOTAL_DIAS_IMSS, ACUMULADO_DIAS_IMSS, DIAS_IMSS_DEL_MES As Double
            Dim T_SUBSIDIOS As DataTable
            Dim IMPUESTO, IMPUESTO_DIF As Double
            Dim CREDITO As Double
            Dim TABLA113, TABLA114, TABLA115 As CLS_TABLAS_IMPUESTOS
            Dim PERIODO As CLS_PERIODO
            Dim TASA_DEL_IMPUESTO, MENOS_LIMITE As Double
            Dim TASA_DEL_SUBSIDIO As Double
            Dim TRABAJADOR As CLS_TRABAJADORc

            Try

                TRABAJADOR = mTRABAJADOR
                CONCEPTOS = mCONCEPTOS
                PERIODO = mPERIODO
                ANUALES = mANUALES


                DIAS_PROYECTADOS = gPARAMS02.DiasProyecta

                ' This period's day count drives every proportional step below, e.g. 15 paid days
                ' with no absences gives 15.
                CONCEPTOS_TASA_ACUMULA = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                CONCEPTOS_TASA_ACUMULA = CONCEPTOS_TASA_ACUMULA - CONCEPTOS("DAUS").Total
                ACUMULADO_DIAS_IMSS = ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("DIASC").AcumuladoMensual
                ACUMULADO_DIAS_IMSS = ACUMULADO_DIAS_IMSS - ANUALES("DAUS").AcumuladoMensual
                DIAS_IMSS_DEL_MES = CONCEPTOS_TASA_ACUMULA + ACUMULADO_DIAS_IMSS

                ' When PGR1 is zero or negative, IMP1, SUBS and CRED are all set to zero, so only
                ' the 51/51A step runs on a zero difference.
                If CONCEPTOS("PGR1").Total > 0 Then
                    If PERIODO.IsMesFin Then
                        ' At month end the base is the actual monthly income, e.g. 4500
                        ' accumulated plus 4500 now gives 9000, provided the period has a positive
                        ' day count; otherwise the base is zero.
                        BASE = IIf(CONCEPTOS_TASA_ACUMULA > 0, ANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total, 0)
                    Else
                        ' Mid-month, income is projected to a full month, e.g. PGR1_anterior 0,
                        ' PGR1 4500, 15 days and DiasProyecta 30.4 give 4500 / 15 * 30.4 = 9120.
                        BASE = IIf(CONCEPTOS_TASA_ACUMULA > 0, ((TRABAJADOR.PGR1_anterior + CONCEPTOS("PGR1").Total) / CONCEPTOS_TASA_ACUMULA * DIAS_PROYECTADOS), 0)
                    End If

                    ' A non-zero captured PGR1 value replaces both the PGR1 Total and the base, so
                    ' the captured amount is used without projection or accumulation.
                    If CONCEPTOS("PGR1").Cap1 <> 0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                        BASE = CONCEPTOS("PGR1").Total
                    ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                        BASE = CONCEPTOS("PGR1").Total
                    ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                        BASE = CONCEPTOS("PGR1").Total
                    End If
                    TABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASE)
                    TABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASE)
                    TABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASE)

                    ' The TABLA113 row chosen for the base supplies the lower limit, a fixed fee
                    ' and a percentage on the excess, e.g. limit 5000, fee 300 and 10% give (9120
                    ' - 5000) * 0.10 + 300 = 712.
                    MENOS_LIMITE = TABLA113.LimiteInferior
                    CUOTA_FIJA = TABLA113.CuotaFija
                    TASA_DEL_IMPUESTO = TABLA113.Excedente / 100

                    IMPUESTO = ((BASE - MENOS_LIMITE) * TASA_DEL_IMPUESTO) + CUOTA_FIJA

                    If PERIODO.IsMesFin Then
                        ' At month end, tax already withheld this month is subtracted, leaving
                        ' only what is still due.
                        IMPUESTO = IMPUESTO - ANUALES("IMP1").AcumuladoMensual
                    Else
                        ' Mid-month, the monthly tax is scaled back to the period, e.g. 712 / 30.4
                        ' * 15 ≈ 351.32.
                        IMPUESTO = (IMPUESTO / DIAS_PROYECTADOS) * CONCEPTOS_TASA_ACUMULA
                    End If

                    CONCEPTOS("IMP1").Total = IMPUESTO
                    ' Only Cap1 is used when IMP1 is captured, even if it is zero.
                    If CONCEPTOS("IMP1").Capturado Then CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1

                    ' SUBS is always cleared; the credit is carried in CRED.
                    CONCEPTOS("SUBS").Total = 0
                    CUOTA_FIJA = TABLA115.CuotaFija
                    If PERIODO.IsMesFin Then
                        CUOTA_FIJA = CUOTA_FIJA - ANUALES("CRED").AcumuladoMensual
                        ' At month end, the monthly credit less credit already granted is spread
                        ' over the period's Dias and multiplied by the days in this period.
                        CUOTA_FIJA = (CUOTA_FIJA / mPERIODO.Dias) * CONCEPTOS_TASA_ACUMULA
                    Else
                        CUOTA_FIJA = (CUOTA_FIJA / DIAS_PROYECTADOS) * CONCEPTOS_TASA_ACUMULA
                    End If

                    CONCEPTOS("CRED").Total = CUOTA_FIJA
                    If CONCEPTOS("CRED").Capturado Then CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1

                Else
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("SUBS").Total = 0
                    CONCEPTOS("CRED").Total = 0

                End If

                ' Zero difference leaves 51 and 51A untouched, as in the other variants.
                IMPUESTO_DIF = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

                If IMPUESTO_DIF > 0 Then
                    CONCEPTOS("51").Total = IMPUESTO_DIF
                    CONCEPTOS("51A").Total = 0
                ElseIf IMPUESTO_DIF < 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = IMPUESTO_DIF
                End If

                ' Here captured 51 and 51A take Cap1 directly, even when it is zero, unlike
                ' d_51_ISPT_SegunTabla, which falls back to Cap2 and Cap3.
                If CONCEPTOS("51").Capturado Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                    CONCEPTOS("51A").Total = 0
                End If

                If CONCEPTOS("51A").Capturado Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Projects the month's income by assuming each remaining pay period repeats this period's
        ''' PGR1. It taxes that monthly total, subtracts tax and credit already applied this month,
        ''' and splits what remains evenly over the remaining periods. For example, PGR1 2000,
        ''' accumulated 2000 and 3 remaining periods give a base of 8000; with a monthly tax of 800
        ''' and 200 already withheld, IMP1 = (800 - 200) / 3 = 200.
        ''' </summary>
        Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim BASE As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CUOTA_FIJA As Double
            Dim IMPUESTO, IMPUESTO_DIF As Double
            Dim TABLA113, TABLA114, TABLA115 As CLS_TABLAS_IMPUESTOS
            Dim PERIODO As CLS_PERIODO
            Dim SECUENCIA As Integer

            Dim TASA_DEL_IMPUESTO, MENOS_LIMITE As Double
            Dim TRABAJADOR As CLS_TRABAJADORc

            Try

                TRABAJADOR = mTRABAJADOR
                CONCEPTOS = mCONCEPTOS
                PERIODO = mPERIODO
                ANUALES = mANUALES

                ' Counts the remaining periods including the current one, e.g. 4 periods in the
                ' month at period 2 gives 3; it is forced to at least 1 because it is a divisor
                ' below.
                SECUENCIA = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                If SECUENCIA <= 0 Then SECUENCIA = 1

                ' A captured PGR1 is used as the whole base, without adding accumulation or
                ' projecting.
                If CONCEPTOS("PGR1").Capturado Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    BASE = CONCEPTOS("PGR1").Total
                Else

                    BASE = (CONCEPTOS("PGR1").Total * SECUENCIA) + ANUALES("PGR1").AcumuladoMensual
                End If

                ' The test is on this period's PGR1, not on the projected base, so a zero current
                ' income zeroes IMP1 and CRED even when earlier periods had income.
                If CONCEPTOS("PGR1").Total > 0 Then
                    TABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASE)
                    TABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASE)
                    TABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASE)

                    ' A captured IMP1 or CRED is still divided by the remaining periods at the end
                    ' of this branch.
                    If CONCEPTOS("IMP1").Capturado Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    Else
                        MENOS_LIMITE = TABLA113.LimiteInferior
                        CUOTA_FIJA = TABLA113.CuotaFija
                        TASA_DEL_IMPUESTO = TABLA113.Excedente / 100
                        IMPUESTO = ((BASE - MENOS_LIMITE) * TASA_DEL_IMPUESTO) + CUOTA_FIJA
                        CONCEPTOS("IMP1").Total = IMPUESTO - ANUALES("IMP1").AcumuladoMensual
                    End If

                    If CONCEPTOS("CRED").Capturado Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                    Else
                        CUOTA_FIJA = TABLA115.CuotaFija
                        ' The credit due for the month, minus credit already granted in earlier
                        ' periods, is then split over the remaining periods like the tax.
                        CONCEPTOS("CRED").Total = CUOTA_FIJA - ANUALES("CRED").AcumuladoMensual
                    End If

                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / SECUENCIA
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / SECUENCIA
                Else
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0
                    CONCEPTOS("SUBS").Total = 0

                End If

                IMPUESTO_DIF = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

                If IMPUESTO_DIF > 0 Then
                    CONCEPTOS("51").Total = IMPUESTO_DIF
                    CONCEPTOS("51A").Total = 0
                ElseIf IMPUESTO_DIF < 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = IMPUESTO_DIF
                End If

                ' If 51 is captured but all its capture fields are zero, 51 keeps its calculated
                ' value while 51A is still cleared.
                If CONCEPTOS("51").Capturado Then
                    If CONCEPTOS("51").Cap1 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                    ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                    End If
                    CONCEPTOS("51A").Total = 0
                End If

                If CONCEPTOS("51A").Capturado Then
                    If CONCEPTOS("51A").Cap1 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                    ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                    ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                    End If
                    CONCEPTOS("51").Total = 0
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Projects the month by adding the accumulated PGR1 to this period's PGR1 and to the daily
        ''' salary for the days still to be paid after this period. Mid-month tax and credit are
        ''' prorated by this period's days, a negative result is absorbed before month end, and at
        ''' month end a negative 51A is prorated by days worked in the month.
        ''' </summary>
        Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim BASE As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CUOTA_FIJA As Double
            Dim IMPUESTO, IMPUESTO_DIF As Double
            Dim TABLA113, TABLA114, TABLA115 As CLS_TABLAS_IMPUESTOS
            Dim PERIODO As CLS_PERIODO
            Dim SECUENCIA As Double
            Dim DIAS As Integer
            Dim SUELDOS As Double
            Dim DIAS_PROYECTADOS As Double
            Dim DIAS_SUBSIDIO As Integer

            Dim TASA_DEL_IMPUESTO, MENOS_LIMITE As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim ACUMULADO_PROYECTADO As Integer
            Dim AUX1 As Double

            Try

                TRABAJADOR = mTRABAJADOR
                CONCEPTOS = mCONCEPTOS
                PERIODO = mPERIODO
                ANUALES = mANUALES

                SECUENCIA = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                If SECUENCIA <= 0 Then SECUENCIA = 1

                ' Any category other than SEMANAL is treated as 15-day periods.
                DIAS = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
                ' Days of future salary to add, i.e. (remaining periods - 1) * period days, zero
                ' at month end, e.g. semanal at period 2 of 4 gives 3 * 7 - 7 = 14.
                SUELDOS = IIf(PERIODO.IsMesFin, 0, SECUENCIA * DIAS)
                If SUELDOS > 0 Then SUELDOS = SUELDOS - DIAS

                ' Days covered by the projection, e.g. 21 in the semanal example, zero at month
                ' end; this is only used as a divisor on the mid-month branches.
                DIAS_PROYECTADOS = IIf(PERIODO.IsMesFin, 0, SECUENCIA * DIAS)
                ' Number of days in the month for proration at month end, e.g. 2 quincenal periods
                ' give 30.
                DIAS_SUBSIDIO = PERIODO.SecuenciasMes * DIAS

                ' AUX1 is this period's paid days; ACUMULADO_PROYECTADO adds the month's
                ' accumulated days and is held as an Integer, so fractional days are rounded.
                AUX1 = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total
                ACUMULADO_PROYECTADO = AUX1 + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual

                If CONCEPTOS("PGR1").Capturado Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    BASE = CONCEPTOS("PGR1").Total
                Else
                    ' For example, semanal PGR1 2100, accumulated 2100, daily salary 300 and 14
                    ' days give 2100 + 2100 + 4200 = 8400.
                    BASE = ((CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual + (TRABAJADOR.SueldoDiario * SUELDOS)))
                End If

                If CONCEPTOS("PGR1").Total > 0 Then
                    TABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASE)
                    TABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASE)
                    TABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASE)


                    If CONCEPTOS("IMP1").Capturado Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    Else
                        MENOS_LIMITE = TABLA113.LimiteInferior
                        CUOTA_FIJA = TABLA113.CuotaFija
                        TASA_DEL_IMPUESTO = TABLA113.Excedente / 100

                        IMPUESTO = ((BASE - MENOS_LIMITE) * TASA_DEL_IMPUESTO) + CUOTA_FIJA

                        ' IMP1 is calculated only for SEMANAL and QUINCENAL categories; for any
                        ' other category it keeps its previous Total. Zero days in the month and
                        ' period also force IMP1 to zero.
                        If PERIODO.Categoria = "SEMANAL" Then
                            If PERIODO.IsMesFin Then
                                If ACUMULADO_PROYECTADO + AUX1 = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    CONCEPTOS("IMP1").Total = IMPUESTO - ANUALES("IMP1").AcumuladoMensual
                                End If
                            Else
                                If ACUMULADO_PROYECTADO + AUX1 = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    ' Semanal mid-month takes the tax still due this month and
                                    ' prorates it by days, e.g. (800 - 200) / 21 * 7 = 200.
                                    CONCEPTOS("IMP1").Total = ((IMPUESTO - ANUALES("IMP1").AcumuladoMensual) / DIAS_PROYECTADOS) * AUX1
                                End If

                            End If
                        End If

                        If PERIODO.Categoria = "QUINCENAL" Then
                            If PERIODO.IsMesFin Then
                                If ACUMULADO_PROYECTADO + AUX1 = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    CONCEPTOS("IMP1").Total = IMPUESTO - ANUALES("IMP1").AcumuladoMensual
                                End If
                            Else
                                If ACUMULADO_PROYECTADO + AUX1 = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    ' Quincenal mid-month prorates the whole projected tax without
                                    ' subtracting tax already withheld, e.g. 900 / 30 * 15 = 450.
                                    CONCEPTOS("IMP1").Total = (IMPUESTO / DIAS_PROYECTADOS) * AUX1
                                End If

                            End If

                        End If

                    End If

                    If CONCEPTOS("CRED").Capturado Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                    Else
                        CUOTA_FIJA = TABLA115.CuotaFija
                        ' When the table gives no credit for the base, CRED is set to minus the
                        ' credit already granted this month, so the month's total credit comes
                        ' back to zero.
                        If CUOTA_FIJA > 0 Then
                            If PERIODO.Categoria = "SEMANAL" Then
                                If PERIODO.IsMesFin Then
                                    If ACUMULADO_PROYECTADO + AUX1 = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        CONCEPTOS("CRED").Total = CUOTA_FIJA - ANUALES("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If ACUMULADO_PROYECTADO + AUX1 = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        CONCEPTOS("CRED").Total = ((CUOTA_FIJA - ANUALES("CRED").AcumuladoMensual) / DIAS_PROYECTADOS) * AUX1
                                    End If
                                End If
                            End If
                            If PERIODO.Categoria = "QUINCENAL" Then
                                If PERIODO.IsMesFin Then
                                    If ACUMULADO_PROYECTADO + AUX1 = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        CONCEPTOS("CRED").Total = CUOTA_FIJA - ANUALES("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If ACUMULADO_PROYECTADO + AUX1 = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        CONCEPTOS("CRED").Total = CUOTA_FIJA / DIAS_PROYECTADOS * AUX1
                                    End If
                                End If
                            End If

                        Else
                            CONCEPTOS("CRED").Total = 0

                            If ANUALES("CRED").AcumuladoMensual > 0 Then
                                CONCEPTOS("CRED").Total = ANUALES("CRED").AcumuladoMensual * -1
                            End If
                        End If
                    End If
                Else
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0

                End If

                IMPUESTO_DIF = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

                If IMPUESTO_DIF > 0 Then
                    CONCEPTOS("51").Total = IMPUESTO_DIF
                    CONCEPTOS("51A").Total = 0
                ElseIf IMPUESTO_DIF < 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = IMPUESTO_DIF
                End If

                ' Before month end, a negative difference is not kept: 51 and 51A are cleared and
                ' CRED is lowered to IMP1 so the two net to zero, e.g. IMP1 100 and CRED 150
                ' become CRED 100.
                If Not PERIODO.IsMesFin And CONCEPTOS("51A").Total <> 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = 0
                    CONCEPTOS("CRED").Total = CONCEPTOS("IMP1").Total
                End If

                ' At month end, a negative 51A is scaled by days worked over days in the month,
                ' e.g. -300 with 20 of 30 days gives -200.
                If PERIODO.IsMesFin And CONCEPTOS("51A").Total < 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Total / DIAS_SUBSIDIO * (ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + AUX1)

                End If

                ' Captured 51 and 51A follow the same Cap1, Cap2, Cap3 precedence as in
                ' d_51_ISPT_Proyecta, with 51A checked last so it wins when both are captured.
                If CONCEPTOS("51").Capturado Then
                    If CONCEPTOS("51").Cap1 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                    ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                    End If
                    CONCEPTOS("51A").Total = 0
                End If

                If CONCEPTOS("51A").Capturado Then
                    If CONCEPTOS("51A").Cap1 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                    ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                    ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                    End If
                    CONCEPTOS("51").Total = 0
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End Function

    End Class

End Namespace
