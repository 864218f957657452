' Computes one worker's payroll concepts for one period: grocery vouchers and their exempt part
' (45, 49, 45A), incapacity subsidy (46), manual adjustments (50, 56B) and the income-tax
' withholding (51, 51A, 51B). Each method reads and writes entries of a shared concept collection
' keyed by code strings, through Total, Cap1 to Cap3, Capturado, Exento and Gravado, and takes
' month-to-date figures from the AcumuladoMensual of the annual collection. No method returns a
' value. Methods 45A, 50 and 56B add their totals into PGR1, and d_51_ISPT_ and
' d_51_ISPT_SegunTabla read PGR1 as the taxable base, so those three must run first. Each method
' catches its own exceptions and shows them in a message box, keeping whatever it wrote before the
' failure.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS.MOD_FUNCIONES
Imports System.Windows.Forms
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_CALDENOR
        Implements I_FORMULARIO

        ''' <summary>
        ''' Works out concept 45 in one of three ways: a captured amount, a rule chosen by company
        ''' key and factor type for category "S", or a salary percentage for other categories. The
        ''' result is capped at the concept-49 maximum, and the capped amount is also written as the
        ''' exempt part in concept 49. Unlike 45A, 50 and 56B, this method does not add anything to
        ''' PGR1.
        ''' </summary>
        Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim Aplicar45Nuevo As Double
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Dim Anuales As CLS_COLLECTION_CONCEPTOS
                Dim DiasPeriodoAux As Double
                Dim DiasPeriodoAnt As Double
                Dim DiasPeriodoAcu As Double
                Dim DiasMes As Integer
                Dim DiasProyecta As Integer
                Dim Factor As Double
                Dim PESOS45 As Double
                Dim PESOS45M As Double
                Dim Maximo_45 As Double
                Dim Porcent As Double
                Dim Maximo_49 As Double
                Dim PeriodoX As CLS_PERIODO
                Dim Trabajador As CLS_TRABAJADORc

                PeriodoX = mPERIODO
                Trabajador = mTRABAJADOR
                Conceptos = mCONCEPTOS
                Anuales = mANUALES

                '******** CALCULA LOS DIAS TRABAJADOS EN EL PERIODO ********
                DiasPeriodoAux = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total
                ' Subtracting (DAUS - DIASO) takes off absences and adds DIASO days back. For
                ' example, DVIG 15, DAUS 2 and DIASO 1 give 15 - 2 + 1 = 14.
                DiasPeriodoAux -= Conceptos("DAUS").Total - Conceptos("DIASO").Total

                '••••••••••••••• Verifica si es ingreso en el mes
                If Trabajador.FechaIngreso >= PeriodoX.FechaInicial And Trabajador.FechaIngreso <= PeriodoX.FechaFinal Then
                    ' A worker hired inside the period gets calendar days from the hire date to
                    ' the period end, inclusive, and the concept-based count above is thrown away.
                    ' Hired on the 10th with a period ending on the 15th gives 5 + 1 = 6 days.
                    DiasPeriodoAux = DateDiff(DateInterval.Day, Trabajador.FechaIngreso, PeriodoX.FechaFinal) + 1
                End If

                '******** CALCULA LOS DIAS TRABAJADOS ACUMULADOS EN EL MES *******
                DiasPeriodoAnt = Anuales("DVIG").AcumuladoMensual + Anuales("DVAC").AcumuladoMensual + Anuales("SEPD").AcumuladoMensual + Anuales("DPEND").AcumuladoMensual
                ' Same day arithmetic as the period count, applied to month-to-date accumulations.
                ' The hire-date override is not applied to this figure.
                DiasPeriodoAnt -= Anuales("DAUS").AcumuladoMensual - Anuales("DIASO").AcumuladoMensual

                '******** CALCULA LOS DIAS TRABAJADOS DEL MES *******
                DiasPeriodoAcu = DiasPeriodoAux + DiasPeriodoAnt

                ' Days in the calendar month that contains the period start. Several proration
                ' rules divide by this number.
                DiasMes = Date.DaysInMonth(Year(PeriodoX.FechaInicial), Month(PeriodoX.FechaInicial))

                '******** CALCULA EL MAXIMO DEL 49 ********
                Porcent = IIf(Trabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is a daily reference amount, the UMA when Aplica_Uma is "SI" and the
                ' minimum wage otherwise, times 15 plus the DPEND days. With a rate of 100 and
                ' DPEND 0 the cap is 1500.
                Maximo_49 = Porcent * (15 + Conceptos("DPEND").Total)

                '******** ******************************************* ********
                '******** CALCULA EL VALOR DE VALES DESPENSA NORMAL   ********
                '******** ******************************************* ****** INCIO Concepto 45 !!!!!!!! 
                '******** ******************************************* ********


                PESOS45 = 0

                ' A captured concept 45 always wins over the calculation. When it is captured with
                ' Cap1 = 0, the amount is 0 and no calculated rule is used.
                If Conceptos("45").Capturado = True Then
                    If Not Conceptos("45").Cap1 = 0 Then
                        PESOS45 = Conceptos("45").Cap1
                    Else
                        PESOS45 = 0
                    End If
                ElseIf Trabajador.CategoriaFactor.Trim = "S" Then
                    ' This rule only covers companies outside 009, 012, 002, 003 and 006. Those
                    ' five companies fall through to the specific rules below. When none of those
                    ' rules matches, for example 002 outside month end or 009 with a type other
                    ' than SPB or SNB, PESOS45 stays 0.
                    If Not Trabajador.ClaveCompania.Trim = "009" And Not Trabajador.ClaveCompania.Trim = "012" And Not Trabajador.ClaveCompania.Trim = "002" And Not Trabajador.ClaveCompania.Trim = "003" And Not Trabajador.ClaveCompania.Trim = "006" Then
                        Factor = gPARAMS02.ValesDespensaSp
                        PESOS45 = Trabajador.SueldoDiario * DiasPeriodoAux * Factor
                    End If

                    If Trabajador.ClaveCompania.Trim = "009" And Trabajador.TipoFactor.Trim = "SPB" Then
                        ' A fixed monthly amount is prorated by calendar days. With 15 days in a
                        ' 30-day month this gives 135 / 30 * 15 = 67.5.
                        PESOS45 = (135 / DiasMes) * DiasPeriodoAux
                    End If

                    If Trabajador.ClaveCompania.Trim = "009" And Trabajador.TipoFactor.Trim = "SNB" Then
                        PESOS45 = (350 / DiasMes) * DiasPeriodoAux
                    End If

                    If Trabajador.ClaveCompania.Trim = "012" Then
                        ' This prorates the parameter over the period length; DiasPeriodoAux already
                        ' counts DIASO days as paid.
                        PESOS45 = ((gPARAMS02.ValesDespensaSc / PeriodoX.Dias) * DiasPeriodoAux)
                    End If

                    ' Paid only in the period that closes the month. The payment is what remains
                    ' of the monthly 250 after earlier periods, prorated by the month-to-date
                    ' days. If 100 was paid already and 30 of 31 days were worked, the payment is
                    ' 150 / 31 * 30 ≈ 145.16.
                    If Trabajador.ClaveCompania.Trim = "006" And PeriodoX.IsMesFin = True Then
                        PESOS45M = 250 - Anuales("45").AcumuladoMensual
                        PESOS45 = (PESOS45M / DiasMes) * DiasPeriodoAcu
                    End If

                    ' The SPA rule accepts exactly 21 accumulated days (>= 21), while the SNA rule
                    ' below needs more than 21. Both replace the amount with a flat figure rather
                    ' than prorating it.
                    If Trabajador.ClaveCompania.Trim = "002" And PeriodoX.IsMesFin = True And Trabajador.TipoFactor.Trim = "SPA" And DiasPeriodoAcu >= 21 Then
                        PESOS45 = 440
                    End If

                    If Trabajador.ClaveCompania.Trim = "002" And PeriodoX.IsMesFin = True And Trabajador.TipoFactor.Trim = "SNA" And DiasPeriodoAcu > 21 Then
                        PESOS45 = 470
                    End If


                    ' Month-end only. A monthly 530 is prorated over the month-to-date days
                    ' against the calendar month length.
                    If Trabajador.ClaveCompania.Trim = "003" And PeriodoX.IsMesFin = True Then
                        PESOS45 = (530 / DiasMes) * DiasPeriodoAcu
                    End If

                Else
                    ' Categories other than "S" use a percentage of the daily salary. Here the day
                    ' base is DiasPeriodoAux plus the DIASO total added once more.
                    If Trabajador.ClaveCompania.Trim <> "009" Then

                        Factor = gPARAMS02.ValesDespensaCp
                        PESOS45 = Trabajador.SueldoDiario * (DiasPeriodoAux + Conceptos("DIASO").Total) * Factor
                    Else
                        If Trabajador.ClaveCompania.Trim = "009" Then
                            ' Company 009 uses a fixed 8% of daily salary per day. A daily salary
                            ' of 200 over 15 days gives 240.
                            PESOS45 = Trabajador.SueldoDiario * 0.08 * DiasPeriodoAux
                        End If
                    End If
                End If

                '******** ******************************************* ********
                '******** COMPARA Y APLICA EL TOPE MAXIMO DEL CONCEPTO ********
                '******** ******************************************* ********
                If PESOS45 > Maximo_49 Then
                    PESOS45 = Maximo_49
                End If

                Conceptos("45").Total = PESOS45

                ' PESOS45 was already capped, so this expression always yields the concept-45
                ' total itself.
                Maximo_45 = IIf(Conceptos("45").Total <= Maximo_49, Conceptos("45").Total, Maximo_49)


                Conceptos("49").Total = Maximo_45
                Conceptos("49").Exento = Maximo_45
                ' Exento equals the capped total, so the taxed part of 45 always comes out as 0
                ' here.
                Conceptos("45").Gravado = Conceptos("45").Total - Conceptos("49").Exento


            Catch ex As Exception
                ' The message includes the worker key, so the failing employee can be identified
                ' in a batch run.
                MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes the voucher complement 45A and adds it to PGR1 as fully taxed income. It starts
        ''' from zero, so companies and categories with no matching rule contribute nothing.
        ''' </summary>
        Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim DiasPeriodoAux As Double
                Dim DiasPeriodoAnt As Double
                Dim DiasPeriodoAcu As Double
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Dim Anuales As CLS_COLLECTION_CONCEPTOS
                Dim PeriodoX As CLS_PERIODO
                Dim Trabajador As CLS_TRABAJADORc
                Dim DiasMes As Integer
                Dim SalarioMinimo As Double
                Dim Limite_MM As Double

                Conceptos = mCONCEPTOS
                Trabajador = mTRABAJADOR
                Anuales = mANUALES
                PeriodoX = mPERIODO
                ' Resetting here means that any branch that does not assign 45A leaves a 0 total.
                ' That zero is then what gets added to PGR1.
                Conceptos("45A").Total = 0

                '************* VERIFICA EL CAMBIO EN LA TABLA DEL TRABAJADOR ************* 
                Trabajador.LoadKardexBasico()

                '******** CALCULA LOS DIAS DEL MES *******
                DiasMes = Date.DaysInMonth(Year(PeriodoX.FechaInicial), Month(PeriodoX.FechaInicial))


                '******** CALCULA LOS DIAS TRABAJADOS EN EL PERIODO ********

                DiasPeriodoAux = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total
                ' Unlike p_45_ValesDespensa, this method spells out the subtraction of DAUS and
                ' the addition of DIASO as separate steps. It also does not apply the hire-date
                ' override.
                DiasPeriodoAux = DiasPeriodoAux - Conceptos("DAUS").Total
                DiasPeriodoAux = DiasPeriodoAux + Conceptos("DIASO").Total
                '******** CALCULA LOS DIAS TRABAJADOS ACUMULADOS EN EL MES *******

                DiasPeriodoAnt = Anuales("DVIG").AcumuladoMensual + Anuales("DVAC").AcumuladoMensual + Anuales("SEPD").AcumuladoMensual + Anuales("DPEND").AcumuladoMensual
                DiasPeriodoAnt = DiasPeriodoAnt - Anuales("DAUS").AcumuladoMensual
                DiasPeriodoAnt = DiasPeriodoAnt + Anuales("DIASO").AcumuladoMensual
                '******** CALCULA LOS DIAS TRABAJADOS A PROYECTAR *******

                DiasPeriodoAcu = DiasPeriodoAux + DiasPeriodoAnt

                SalarioMinimo = GetSalarioMinimo_(Trabajador, PeriodoX)
                Limite_MM = SalarioMinimo * (DiasPeriodoAux)
                Limite_MM = System.Math.Round(Limite_MM, 0)

                ' A captured Cap1 is treated as a monthly amount and prorated by the period days.
                ' Category "C" divides by a 30-day month and other categories by the calendar
                ' month length. For 3000 over 15 days, "C" gives 1500 and a 31-day month gives ≈
                ' 1451.61.
                If Conceptos("45A").Capturado Then
                    If Trabajador.ClaveCompania.Trim = "001" Or Trabajador.ClaveCompania.Trim = "004" Then
                        If Trabajador.CategoriaFactor.Trim = "C" Then
                            Conceptos("45A").Total = (Conceptos("45A").Cap1 / 30) * DiasPeriodoAux
                        Else
                            Conceptos("45A").Total = (Conceptos("45A").Cap1 / DiasMes) * DiasPeriodoAux
                        End If
                    End If

                    If Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim = "005" Then
                        If Trabajador.CategoriaFactor.Trim = "C" Then
                            Conceptos("45A").Total = (Conceptos("45A").Cap1 / 30) * DiasPeriodoAux
                        Else
                            Conceptos("45A").Total = (Conceptos("45A").Cap1 / DiasMes) * DiasPeriodoAux
                        End If
                    End If

                    If Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim = "012" Then
                        If Trabajador.CategoriaFactor.Trim = "C" Then
                            Conceptos("45A").Total = (Conceptos("45A").Cap1 / 30) * DiasPeriodoAux
                        Else
                            Conceptos("45A").Total = (Conceptos("45A").Cap1 / DiasMes) * DiasPeriodoAux
                        End If
                    End If

                    If Trabajador.ClaveCompania.Trim = "002" Or Trabajador.ClaveCompania.Trim = "003" Then
                        If Trabajador.CategoriaFactor.Trim = "C" Then
                            Conceptos("45A").Total = (Conceptos("45A").Cap1 / 30) * DiasPeriodoAux
                        Else
                            Conceptos("45A").Total = (Conceptos("45A").Cap1 / DiasMes) * DiasPeriodoAux
                        End If
                    End If

                    ' For company 006 only category "S" prorates the captured amount. Other 006
                    ' categories leave 45A at 0 when it is captured.
                    If Trabajador.ClaveCompania.Trim = "006" Then
                        If Trabajador.CategoriaFactor.Trim = "S" Then
                            Conceptos("45A").Total = (Conceptos("45A").Cap1 / DiasMes) * DiasPeriodoAux
                        End If
                    End If
                Else

                    ' When 45A is not captured, only company 006 category "C" is calculated. The
                    ' amount is 10% of the daily salary per day, capped at the minimum wage times
                    ' the days, rounded to a whole unit.
                    If Trabajador.ClaveCompania.Trim = "006" Then
                        If Trabajador.CategoriaFactor.Trim = "C" Then
                            SalarioMinimo = gPARAMS02.SalarioMinimoDf
                            Limite_MM = SalarioMinimo * (DiasPeriodoAux)
                            ' Math.Round with no mode rounds halves to the even neighbour, so
                            ' 1302.5 becomes 1302.
                            Limite_MM = System.Math.Round(Limite_MM, 0)
                            Conceptos("45A").Total = Trabajador.SueldoDiario * 0.1 * DiasPeriodoAux
                            If Conceptos("45A").Total > Limite_MM Then
                                Conceptos("45A").Total = Limite_MM
                            End If
                        End If
                    End If
                End If
                ' PGR1 accumulates the taxable perceptions that the ISPT methods read. This
                ' addition has to happen before they run.
                Conceptos("PGR1").Total += Conceptos("45A").Total
                Conceptos("45A").Exento = 0
                Conceptos("45A").Gravado = Conceptos("45A").Total - Conceptos("45A").Exento
            Catch ex As Exception
                MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes subsidy concept 46 only while Subsidio_Incap is set. Cap1 counts days at 40% of
        ''' the daily salary, Cap2 counts days at the full daily salary, and Cap3 is a fixed amount.
        ''' The first nonzero capture decides.
        ''' </summary>
        Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc

                Conceptos = mCONCEPTOS
                Trabajador = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap Then

                    If Not Conceptos("46").Cap1 = 0 Then
                        ' Three days at a daily salary of 200 give 200 * 0.4 * 3 = 240.
                        Conceptos("46").Total = (Trabajador.SueldoDiario * 0.4) * Conceptos("46").Cap1
                    Else
                        If Not Conceptos("46").Cap2 = 0 Then
                            Conceptos("46").Total = Trabajador.SueldoDiario * Conceptos("46").Cap2
                        Else
                            ' When all three captures are 0, Total keeps whatever value it already
                            ' had.
                            If Not Conceptos("46").Cap3 = 0 Then
                                Conceptos("46").Total = Conceptos("46").Cap3
                            End If
                        End If
                    End If
                    ' When Subsidio_Incap equals 1 the whole total is taxed. Any other value that
                    ' passes the If above makes it fully exempt.
                    Conceptos("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, Conceptos("46").Total)
                    Conceptos("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, Conceptos("46").Total, 0)

                End If
            Catch ex As Exception
                MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The first nonzero capture among Cap1, Cap2 and Cap3 becomes the concept-50 total, which
        ''' is added to PGR1 and treated as fully taxed.
        ''' </summary>
        Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS

                Conceptos = mCONCEPTOS

                If Not Conceptos("50").Cap1 = 0 Then
                    Conceptos("50").Total = Conceptos("50").Cap1
                Else
                    If Not Conceptos("50").Cap2 = 0 Then
                        Conceptos("50").Total = Conceptos("50").Cap2
                    Else
                        ' With all captures at 0, Total is left unchanged, and that existing value
                        ' is still what gets added to PGR1 below.
                        If Not Conceptos("50").Cap3 = 0 Then
                            Conceptos("50").Total = Conceptos("50").Cap3
                        End If

                    End If
                End If
                'GRAVADO MENSUAL
                Conceptos("PGR1").Total += Conceptos("50").Total
                Conceptos("50").Exento = 0
                Conceptos("50").Gravado = Conceptos("50").Total - Conceptos("50").Exento
            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same capture precedence as concept 50 (Cap1, then Cap2, then Cap3). The concept-56B
        ''' total is added to PGR1 and is fully taxed.
        ''' </summary>
        Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS


                Conceptos = mCONCEPTOS

                If Not Conceptos("56B").Cap1 = 0 Then
                    Conceptos("56B").Total = Conceptos("56B").Cap1
                Else
                    If Not Conceptos("56B").Cap2 = 0 Then
                        Conceptos("56B").Total = Conceptos("56B").Cap2
                    Else
                        If Not Conceptos("56B").Cap3 = 0 Then
                            Conceptos("56B").Total = Conceptos("56B").Cap3
                        End If
                    End If
                End If

                Conceptos("PGR1").Total += Conceptos("56B").Total
                Conceptos("56B").Exento = 0
                Conceptos("56B").Gravado = Conceptos("56B").Total - Conceptos("56B").Exento
            Catch ex As Exception
                MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes concept 51B, the extra tax on profit-sharing (08A) and year-end bonus (31, 31A)
        ''' payments flagged with Reglamento 86. Each payment is turned into a monthly-equivalent
        ''' slice. The tax added by that slice on top of a 30-day salary gives a rate, and the rate
        ''' is applied to the whole payment.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Dim Pgr_Mensual As Double
                Dim PagoAguinaldo As Double
                Dim PagoPTU As Double
                Dim ImpAguinaldo As Double
                Dim ImpPTU As Double
                Dim DaysOfMonth As Integer
                Dim ImpuestosPerido As New CLS_IMPUESTOS
                Dim ImpuestosAguinaldos As New CLS_IMPUESTOS
                Dim ImpuestosPTU As New CLS_IMPUESTOS
                Dim PorcentajeA_P As Double
                Dim BaseA_P As Double
                Dim PagoTotalAP As Double
                Dim ImpuestoTP As Double

                Conceptos = mCONCEPTOS
                DaysOfMonth = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly base always assumes 30 days of the daily salary, whatever the period
                ' length. Its tax, ImpuestosPerido.ISPT, is the reference that every payment's tax
                ' is compared against.
                Pgr_Mensual = mTRABAJADOR.SueldoDiario * 30
                ImpPTU = 0
                ImpAguinaldo = 0

                ImpuestosPerido.CalculoReglamento113_(Pgr_Mensual)

                ' A captured 51B replaces the whole calculation with Cap1, even when Cap1 is 0.
                If Conceptos("51B").Capturado = True Then
                    Conceptos("51B").Total = Conceptos("51B").Cap1
                Else

                    If Conceptos("08A").Reglamento = 86 Then
                        PagoPTU = Conceptos("08A").Total
                        ' Spreads the payment over a year and takes about one month of it (30.4
                        ' days). A payment of 3650 becomes 3650 / 365 * 30.4 = 304.
                        BaseA_P = (PagoPTU / 365) * (30.4)
                        PagoTotalAP = Pgr_Mensual + BaseA_P
                        ImpuestosAguinaldos.CalculoReglamento113_(PagoTotalAP)
                        ' ImpuestosAguinaldos is reused for each payment, so its ISPT is read
                        ' right after each CalculoReglamento113_ call.
                        ImpuestoTP = ImpuestosAguinaldos.ISPT - ImpuestosPerido.ISPT
                        If Not BaseA_P = 0 Then
                            ' Marginal rate: if the 304 slice adds 30.4 of tax, the rate is 0.1
                            ' and the 3650 payment owes 365.
                            PorcentajeA_P = ImpuestoTP / BaseA_P
                            ImpPTU = PagoPTU * PorcentajeA_P
                        Else
                            ImpPTU = 0
                        End If

                    Else
                        ImpPTU = 0
                    End If

                    If Conceptos("31").Reglamento = 86 Then
                        ' Only the non-exempt part of concept 31 (Total minus EX31) is taxed.
                        PagoAguinaldo = Conceptos("31").Total - Conceptos("EX31").Total
                        BaseA_P = (PagoAguinaldo / 365) * (30.4)
                        PagoTotalAP = Pgr_Mensual + BaseA_P
                        ImpuestosAguinaldos.CalculoReglamento113_(PagoTotalAP)
                        ImpuestoTP = ImpuestosAguinaldos.ISPT - ImpuestosPerido.ISPT

                        If Not BaseA_P = 0 Then
                            PorcentajeA_P = ImpuestoTP / BaseA_P
                            ImpAguinaldo += PagoAguinaldo * PorcentajeA_P
                        Else
                            ImpAguinaldo += 0
                        End If
                    Else
                        ImpAguinaldo += 0
                    End If

                    If Conceptos("31A").Reglamento = 86 Then
                        PagoAguinaldo = Conceptos("31A").Total
                        BaseA_P = (PagoAguinaldo / 365) * (30.4)
                        PagoTotalAP = Pgr_Mensual + BaseA_P
                        ImpuestosAguinaldos.CalculoReglamento113_(PagoTotalAP)
                        ImpuestoTP = ImpuestosAguinaldos.ISPT - ImpuestosPerido.ISPT

                        If Not BaseA_P = 0 Then
                            PorcentajeA_P = ImpuestoTP / BaseA_P
                            ImpAguinaldo += PagoAguinaldo * PorcentajeA_P
                        Else
                            ImpAguinaldo += 0
                        End If
                    Else
                        ImpAguinaldo += 0
                    End If

                    ' PTU tax is assigned once, while the bonus taxes accumulate, so 51B is the
                    ' sum of all three parts. A negative result is floored at 0.
                    Conceptos("51B").Total = ImpAguinaldo + ImpPTU
                    If Conceptos("51B").Total < 0 Then
                        Conceptos("51B").Total = 0
                    End If


                End If

            Catch ex As Exception
                MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Withholding from the period's own tax table. Tax and subsidy come from the table named
        ''' in mPERIODO.Tabla_Ispt, looked up on PGR1. The net goes to 51 when positive and to 51A,
        ''' kept as a negative number, when it is a credit. Captured values then override the
        ''' result.
        ''' </summary>
        Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Dim Pgr As Double
                Dim Base_93 As Double
                Dim Isp As Double
                Dim TablaImpuestos As String
                Dim Subsidio As Double
                Dim Trabajador As CLS_TRABAJADORc

                Trabajador = mTRABAJADOR
                Conceptos = mCONCEPTOS
                Pgr = Conceptos("PGR1").Total
                Base_93 = 0

                Isp = 0
                Subsidio = 0
                ' A PGR1 of zero or below skips the table lookups, so IMP1 and CRED are both
                ' written as 0.
                If Pgr > 0 Then
                    'Calculando el ISP
                    Isp = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, Pgr)
                    Subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, Pgr)
                End If

                Conceptos("IMP1").Total = Isp
                Conceptos("CRED").Total = Subsidio

                Base_93 = Conceptos("IMP1").Total - Conceptos("CRED").Total


                ' A net of exactly 0 matches neither branch, so 51 and 51A keep their earlier
                ' values.
                If Base_93 > 0 Then
                    Conceptos("51").Total = Base_93
                    Conceptos("51A").Total = 0
                ElseIf Base_93 < 0 Then
                    Conceptos("51").Total = 0
                    Conceptos("51A").Total = Base_93

                End If


                ' A captured 51 uses its first nonzero Cap and zeroes 51A. If all its caps are 0,
                ' 51 keeps the calculated value.
                If Conceptos("51").Capturado = True Then
                    Conceptos("51A").Total = 0
                    If Not Conceptos("51").Cap1 = 0 Then
                        Conceptos("51").Total = Conceptos("51").Cap1
                    Else
                        If Not Conceptos("51").Cap2 = 0 Then
                            Conceptos("51").Total = Conceptos("51").Cap2
                        Else

                            If Not Conceptos("51").Cap3 = 0 Then
                                Conceptos("51").Total = Conceptos("51").Cap3
                            End If

                        End If
                    End If

                End If

                ' 51A is checked last, so if both 51 and 51A are captured, 51A wins and 51 becomes
                ' 0.
                If Conceptos("51A").Capturado = True Then

                    Conceptos("51").Total = 0

                    If Not Conceptos("51A").Cap1 = 0 Then
                        Conceptos("51A").Total = Conceptos("51A").Cap1
                    Else
                        If Not Conceptos("51A").Cap2 = 0 Then
                            Conceptos("51A").Total = Conceptos("51A").Cap2
                        Else

                            If Not Conceptos("51A").Cap3 = 0 Then
                                Conceptos("51A").Total = Conceptos("51A").Cap3
                            End If

                        End If
                    End If

                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Withholding by projecting the period's income to a month. Outside month end, PGR1 is
        ''' scaled to DiasProyecta days, taxed with table 113, and the tax is scaled back to the
        ''' period days. At month end, the month-to-date PGR1 is taxed and the tax already withheld
        ''' this month is subtracted. The subsidy follows a similar pattern with table 115.
        ''' </summary>
        Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Dim Anuales As CLS_COLLECTION_CONCEPTOS
                Dim CalcISPT As Double
                Dim DiasPeriodoAct As Double
                Dim DiasPeriodoAnt As Double
                Dim DiasProyecta As Double
                Dim DiasAguinaldo As Double
                Dim DiasPeriodo As Double
                Dim BaseA_P As Double
                Dim ImpA_P As Double
                Dim Porcent As Double
                Dim P_Imp As Double
                Dim Impuesto As Double
                Dim TablaImp113 As DataTable
                Dim LimInferior As Double
                Dim CouotaFija As Double
                Dim PorcExc As Double
                Dim Excedente As Double
                Dim ISPT As Double
                Dim SUBSIDIO As Double
                Dim Impuesto_113 As CLS_TABLAS_IMPUESTOS
                Dim Impuesto_114 As CLS_TABLAS_IMPUESTOS
                Dim Impuesto_115 As CLS_TABLAS_IMPUESTOS
                Dim Trabajador As CLS_TRABAJADORc
                Dim DiasPeriodoAux As Double
                Dim DiasIMSS As Double

                Trabajador = mTRABAJADOR
                Conceptos = mCONCEPTOS
                Anuales = mANUALES

                DiasProyecta = gPARAMS02.DiasProyecta

                '******** CALCULA LOS DIAS TRABAJADOS EN EL PERIODO ********
                DiasPeriodoAux = Conceptos("DVIG").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total + Conceptos("DIASC").Total
                ' This day count includes DIASC but not DIASO, unlike the voucher methods.
                DiasPeriodoAux = DiasPeriodoAux - Conceptos("DAUS").Total


                '******** CALCULA LOS DIAS TRABAJADOS ACUMULADOS EN EL MES *******
                DiasPeriodoAnt = Anuales("DVIG").AcumuladoMensual + Anuales("SEPD").AcumuladoMensual + Anuales("DPEND").AcumuladoMensual + Anuales("DVAC").AcumuladoMensual + Anuales("DIASC").AcumuladoMensual
                DiasPeriodoAnt = DiasPeriodoAnt - Anuales("DAUS").AcumuladoMensual


                '******** CALCULA LOS DIAS TRABAJADOS DEL MES *******
                DiasPeriodo = DiasPeriodoAux + DiasPeriodoAnt

                'SUMA LAS PERCEPCIONES DEL PERIODO ACTUAL -- * INICIO CALCULO DE ISPT * --
                If Conceptos("PGR1").Total > 0 Then

                    If mPERIODO.IsMesFin Then
                        ' Both IIf arguments are always evaluated. When DiasPeriodoAux is 0, the
                        ' Double division gives Infinity or NaN without throwing, and that result
                        ' is discarded in favour of 0.
                        CalcISPT = IIf(DiasPeriodoAux > 0, Anuales("PGR1").AcumuladoMensual + Conceptos("PGR1").Total, 0)
                    Else
                        ' With PGR1_anterior 0, a current PGR1 of 7500 over 15 days and
                        ' DiasProyecta 30.4, the projected base is 7500 / 15 * 30.4 = 15200.
                        CalcISPT = IIf(DiasPeriodoAux > 0, ((Trabajador.PGR1_anterior + Conceptos("PGR1").Total) / DiasPeriodoAux * (DiasProyecta)), 0)
                    End If

                    ' A nonzero capture replaces both PGR1 itself and the base, so no projection
                    ' is applied to a captured amount.
                    If Not Conceptos("PGR1").Cap1 = 0 Then
                        Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                        CalcISPT = Conceptos("PGR1").Total
                    Else
                        If Not Conceptos("PGR1").Cap2 = 0 Then
                            Conceptos("PGR1").Total = Conceptos("PGR1").Cap2
                            CalcISPT = Conceptos("PGR1").Total
                        Else
                            If Not Conceptos("PGR1").Cap3 = 0 Then
                                Conceptos("PGR1").Total = Conceptos("PGR1").Cap3
                                CalcISPT = Conceptos("PGR1").Total
                            End If
                        End If

                    End If
                    '-- DETERMINA CUAL ES EL LIMITE INFERIOR QUE LE CORRESPONDE --
                    Impuesto_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(CalcISPT)
                    Impuesto_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(CalcISPT)
                    Impuesto_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(CalcISPT)
                    '--                        CALCULA EL IMPUESTO DEL PERIODO                         --
                    LimInferior = Impuesto_113.LimiteInferior
                    CouotaFija = Impuesto_113.CuotaFija
                    PorcExc = (Impuesto_113.Excedente / 100)
                    ' With a base of 15200, lower limit 10000, fixed fee 800 and a 20% rate, the
                    ' tax is 5200 * 0.2 + 800 = 1840.
                    Impuesto = ((CalcISPT - LimInferior) * PorcExc) + CouotaFija

                    If mPERIODO.IsMesFin Then
                        ' At month end, IMP1 already withheld earlier in the month is subtracted,
                        ' so this period carries only the difference.
                        Impuesto = Impuesto - Anuales("IMP1").AcumuladoMensual
                    Else
                        ' Scales the projected monthly tax back to the period: 1840 / 30.4 * 15 ≈
                        ' 907.89.
                        Impuesto = ((Impuesto) / DiasProyecta) * (DiasPeriodoAux)
                    End If

                    Conceptos("IMP1").Total = Impuesto

                    ' A captured IMP1 uses Cap1 even when Cap1 is 0.
                    If Conceptos("IMP1").Capturado Then
                        Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
                    End If


                    Conceptos("SUBS").Total = 0
                    CouotaFija = Impuesto_115.CuotaFija
                    If mPERIODO.IsMesFin Then
                        ' At month end, subsidy already credited this month is subtracted. The
                        ' remainder is prorated by the period's Dias.
                        CouotaFija = CouotaFija - Anuales("CRED").AcumuladoMensual
                        SUBSIDIO = (CouotaFija / mPERIODO.Dias) * DiasPeriodoAux
                    Else
                        SUBSIDIO = ((CouotaFija) / DiasProyecta) * (DiasPeriodoAux)
                    End If
                    Conceptos("CRED").Total = SUBSIDIO

                    If Conceptos("CRED").Capturado Then
                        Conceptos("CRED").Total = Conceptos("CRED").Cap1
                    End If

                    'FIN DEL CALCULO DE ISPT
                Else
                    Conceptos("IMP1").Total = 0
                    Conceptos("SUBS").Total = 0
                    Conceptos("CRED").Total = 0

                End If

                ' As in d_51_ISPT_SegunTabla, a net of exactly 0 leaves 51 and 51A untouched. A
                ' credit is stored in 51A as a negative value.
                ISPT = Conceptos("IMP1").Total - Conceptos("CRED").Total


                If ISPT > 0 Then
                    Conceptos("51").Total = ISPT
                    Conceptos("51A").Total = 0
                ElseIf ISPT < 0 Then
                    Conceptos("51").Total = 0
                    Conceptos("51A").Total = ISPT
                End If

                ' Unlike d_51_ISPT_SegunTabla, captures here use only Cap1. When both 51 and 51A
                ' are captured, 51A is checked last and wins.
                If Conceptos("51").Capturado = True Then
                    Conceptos("51").Total = Conceptos("51").Cap1
                    Conceptos("51A").Total = 0
                End If


                If Conceptos("51A").Capturado = True Then
                    Conceptos("51").Total = 0
                    Conceptos("51A").Total = Conceptos("51A").Cap1

                End If
            Catch ex As Exception
                MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function


    End Class
End Namespace
