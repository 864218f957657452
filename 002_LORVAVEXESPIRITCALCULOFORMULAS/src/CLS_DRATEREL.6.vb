' Computes payroll concept totals for one worker in one period, reading day counts and captured
' values from the current collection (Cc or c) and month-to-date figures from the accumulated
' collection (Ca, AcumuladoMensual). Each method writes a concept's Total and, for most, its
' Exento/Gravado split; 45A, 50 and 56B also add their Total to PGR1, which d_51_ISPT_SegunTabla
' and d_51_ISPT_ then read as the taxable base, so those must run first. Captured values
' (Capturado, Cap1 to Cap3) override computed ones. Exceptions are caught and shown in a
' MessageBox, leaving any partly written totals in place.
Imports LORVAVEX.ESPIRIT.ADMIN
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

#Region "CLAVE 045 Vales de Despensa"

    ''' <summary>
    ''' Computes concept 45 from company, category and factor rules, or from a captured Cap1, then
    ''' caps it at a daily base times (15 + DPEND) and writes the exempt part to concept 49.
    ''' </summary>
    Function p_45_ValesDespensa( _
   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
   ByVal mPERIODO As CLS_PERIODO, _
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Declared outside the Try so the Catch can put the worker's key in the message.
        Dim Tr As CLS_TRABAJADORc = Nothing

        Try
            Dim Pd As CLS_PERIODO = mPERIODO
            Tr = mTRABAJADOR
            Dim Cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Ca As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim DiasTrabajaActual As Double
            Dim DiasTrabajaAcumulado As Double
            Dim DiasTrabajaTotales As Double
            Dim DiasMes As Integer
            Dim SalarioMinimo As Double

            Dim InsertSalarioMinimoVales As Double
            Dim MontoExento As Double

            Dim VDespensa As Double
            Dim PorcVales As Double
            Dim AccumulatVales As Double

            Dim VDespensa_Sinaloa As Double

            ' Current-period days are the sum of DVIG, DVAC, SEPD and DPEND.
            DiasTrabajaActual = Cc("DVIG").Total + _
                                Cc("DVAC").Total + _
                                Cc("SEPD").Total + _
                                Cc("DPEND").Total

            ' Only the net of DAUS over DIASO is subtracted; for example, DAUS 3 and DIASO 1
            ' remove 2 days.
            DiasTrabajaActual = DiasTrabajaActual - (Cc("DAUS").Total - Cc("DIASO").Total)

            ' A hire date inside the period replaces the count above with calendar days from hire
            ' to period end, inclusive; hired on the 10th with the period ending on the 15th gives
            ' 5 + 1 = 6. Absences are ignored in that case.
            If Tr.FechaIngreso >= Pd.FechaInicial And _
               Tr.FechaIngreso <= Pd.FechaFinal Then
                DiasTrabajaActual = DateDiff(DateInterval.Day, Tr.FechaIngreso, Pd.FechaFinal) + 1
            End If

            '-----------------------------------------------
            DiasTrabajaAcumulado = Ca("DVIG").AcumuladoMensual + _
                                   Ca("DVAC").AcumuladoMensual + _
                                   Ca("SEPD").AcumuladoMensual + _
                                   Ca("DPEND").AcumuladoMensual

            ' Same day formula as above, applied to month-to-date figures so that the month-end
            ' rules below can use the whole month's days.
            DiasTrabajaAcumulado = DiasTrabajaAcumulado - (Ca("DAUS").AcumuladoMensual - Ca("DIASO").AcumuladoMensual)

            '-----------------------------------------------
            DiasTrabajaTotales = DiasTrabajaActual + DiasTrabajaAcumulado

            ' Month length comes from the period's start date, so a period that crosses a month
            ' boundary uses the first month.
            DiasMes = DateTime.DaysInMonth(Year(Pd.FechaInicial), Month(Pd.FechaInicial))

            ' The comparison is exact and untrimmed, so only the value "SI" selects UMA_Diario;
            ' anything else uses SalarioMinimoDf.
            SalarioMinimo = IIf(Tr.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Cap for concept 45; with a daily base of 100 and DPEND of 2 it is 100 × 17 = 1700.
            InsertSalarioMinimoVales = SalarioMinimo * (15 + Cc("DPEND").Total)
            '----------------------------------------------------------
            '       Calculamos los Vales de Despensa segun la compañia
            '----------------------------------------------------------

            VDespensa = 0

            ' A captured concept bypasses every company rule below, but the cap further down still
            ' applies to Cap1.
            If Cc("45").Capturado Then
                If Cc("45").Cap1 <> 0 Then
                    VDespensa = Cc("45").Cap1
                Else
                    VDespensa = 0
                End If

            Else
                ' Category "S" follows the company-specific rules; every other category goes to
                ' the percentage rule in the Else branch.
                If Tr.CategoriaFactor.Trim = "S" Then  'OPERATIVOS

                    ' Companies outside this list get a percentage of daily salary; for example,
                    ' salary 300, 15 days and ValesDespensaSp 0.1 give 450.
                    If Not Tr.ClaveCompania.Trim = "009" And _
                       Not Tr.ClaveCompania.Trim = "012" And _
                       Not Tr.ClaveCompania.Trim = "002" And _
                       Not Tr.ClaveCompania.Trim = "003" And _
                       Not Tr.ClaveCompania.Trim = "006" Then

                        PorcVales = gPARAMS02.ValesDespensaSp
                        VDespensa = Tr.SueldoDiario * DiasTrabajaActual * PorcVales

                    Else

                        ' Monthly amounts are prorated by days: 135 / 30 × 15 = 67.5 in a 30-day
                        ' month. A 009 worker with any other TipoFactor keeps 0.
                        If Tr.ClaveCompania.Trim = "009" And Tr.TipoFactor.Trim = "SPB" Then VDespensa = (27 * 5) / DiasMes * DiasTrabajaActual
                        If Tr.ClaveCompania.Trim = "009" And Tr.TipoFactor.Trim = "SNB" Then VDespensa = (35 * 10) / DiasMes * DiasTrabajaActual

                        If Tr.ClaveCompania.Trim = "012" Then
                            ' ValesDespensaSc is spread over the period's days and paid for worked
                            ' days plus DIASO.
                            VDespensa = (gPARAMS02.ValesDespensaSc / Pd.Dias) * (DiasTrabajaActual + Cc("DIASO").Total)
                        End If

                        ' Only at month end: what remains of 250 after the month's earlier 45
                        ' payments is spread over month days times total days, then the DIASO
                        ' counts are added. For example, accumulated 100 in a 30-day month with 30
                        ' days gives 150 / 30 × 30 = 150.
                        If Tr.ClaveCompania.Trim = "006" And Pd.IsMesFin Then
                            VDespensa_Sinaloa = (250 - Ca("45").AcumuladoMensual)
                            VDespensa = ((VDespensa_Sinaloa / DiasMes) * DiasTrabajaTotales) + (Cc("DIASO").Total + Ca("DIASO").AcumuladoMensual)

                        End If

                        ' The two factors use different thresholds: SPA pays at exactly 21 total
                        ' days, while SNA needs 22 or more and pays 470. In periods other than
                        ' month end, 002 stays at 0.
                        If Tr.ClaveCompania.Trim = "002" And Pd.IsMesFin And Tr.TipoFactor.Trim = "SPA" And DiasTrabajaTotales >= 21 Then VDespensa = 440
                        If Tr.ClaveCompania.Trim = "002" And Pd.IsMesFin And Tr.TipoFactor.Trim = "SNA" And DiasTrabajaTotales > 21 Then VDespensa = 440 + 30
                        ' At month end, 530 is prorated over the whole month's days; for example,
                        ' 530 / 31 × 31 = 530.
                        If Tr.ClaveCompania.Trim = "003" And Pd.IsMesFin Then VDespensa = (265 * 2) / DiasMes * DiasTrabajaTotales

                    End If

                Else
                    'AHORROS
                    If Not Tr.ClaveCompania.Trim = "009" Then
                        ' This rule also pays DIASO days, unlike the "S" percentage rule above.
                        PorcVales = gPARAMS02.ValesDespensaCp
                        VDespensa = Tr.SueldoDiario * (DiasTrabajaActual + Cc("DIASO").Total) * PorcVales

                    Else 'empresa 009 vales
                        If Tr.ClaveCompania.Trim = "009" Then
                            ' Company 009 uses a fixed 8% of daily salary with no DIASO days;
                            ' salary 250 for 15 days gives 300.
                            VDespensa = Tr.SueldoDiario * 0.08 * DiasTrabajaActual
                        End If
                    End If
                End If

            End If

            ' Applies to computed and captured amounts alike.
            If VDespensa > InsertSalarioMinimoVales Then VDespensa = InsertSalarioMinimoVales
            Cc("45").Total = VDespensa

            ' Because Total is already capped, MontoExento always equals Total here, so Gravado
            ' below comes out 0.
            MontoExento = IIf(Cc("45").Total <= InsertSalarioMinimoVales, Cc("45").Total, InsertSalarioMinimoVales)

            ' Concept 49 carries the exempt amount as both its Total and its Exento.
            Cc("49").Total = MontoExento

            Cc("49").Exento = MontoExento

            Cc("45").Gravado = Cc("45").Total - Cc("49").Exento

        Catch ex As Exception
            ' Errors stop the calculation; concept 45 keeps whatever Total was written before the
            ' failure.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & Tr.Clave.Trim & "): " & ex.Message)
        End Try


    End Function
#End Region


#Region "CLAVE 045A Complemento de Vales de Despensa"

    ''' <summary>
    ''' Computes concept 45A either from a captured monthly amount prorated by worked days, or, when
    ''' not captured, for company 006 category "C" only, as 10% of daily salary capped by
    ''' minimum-wage days. The result is fully taxable and is added to PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales( _
       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim Cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Ca As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Pd As CLS_PERIODO = mPERIODO

            'Borramos el valor del concepto
            Cc("45A").Total = 0

            'Revisamos KARDEX
            Tr.LoadKardexBasico()

            'Obtenemos el valor de los dias del actual mes
            Dim DiasMes As Double
            ' Used as the divisor for non-"C" categories; "C" always divides by 30.
            DiasMes = DateTime.DaysInMonth(Year(Pd.FechaInicial), Month(Pd.FechaInicial))

            'Sumamos todos los dias trabajados
            Dim DiasTrabajaActual As Double
            Dim DiasTrabajaAcumulado As Double
            Dim DiasTrabajaTotales As Double

            Dim SalarioMinimo As Double
            Dim InsertSalarioMinimoVales As Double

            'Obtenemos los dias trabajados en el actual periodo
            DiasTrabajaActual = Cc("DVIG").Total + Cc("DVAC").Total + Cc("SEPD").Total + Cc("DPEND").Total
            ' Subtracting DAUS and adding DIASO gives the same figure as p_45's net subtraction,
            ' but there is no hire-date override here.
            DiasTrabajaActual = DiasTrabajaActual - Cc("DAUS").Total
            DiasTrabajaActual = DiasTrabajaActual + Cc("DIASO").Total

            'Obtenemos los dias trabajados en los periodos anteriores
            DiasTrabajaAcumulado = Ca("DVIG").AcumuladoMensual + Ca("DVAC").AcumuladoMensual + Ca("SEPD").AcumuladoMensual + Ca("DPEND").AcumuladoMensual
            ' Month-to-date days built the same way as the current days above.
            DiasTrabajaAcumulado = DiasTrabajaAcumulado - Ca("DAUS").AcumuladoMensual
            DiasTrabajaAcumulado = DiasTrabajaAcumulado + Ca("DIASO").AcumuladoMensual
            '-----------------------------------------------
            DiasTrabajaTotales = DiasTrabajaActual + DiasTrabajaAcumulado
            '-----------------------------------------------

            '-- modificacion para el salario minimo general del D.F
            '----------------------------------------------------------
            SalarioMinimo = GetSalarioMinimo_(Tr, Pd)
            '------------------------------------------------------
            InsertSalarioMinimoVales = SalarioMinimo * DiasTrabajaActual
            ' Math.Round to zero decimals uses banker's rounding, so 1234.5 becomes 1234.
            InsertSalarioMinimoVales = Round(InsertSalarioMinimoVales, 0)

            ' Cap1 is treated as a monthly amount. With Cap1 600, a 31-day month and 15 days,
            ' non-"C" gives 600 / 31 × 15 ≈ 290.32 and "C" gives 600 / 30 × 15 = 300. Combinations
            ' not listed below stay at 0.
            If Cc("45A").Capturado Then
                If Tr.ClaveCompania.Trim = "001" Or Tr.ClaveCompania.Trim = "004" Then
                    If Tr.CategoriaFactor.Trim = "C" Then
                        Cc("45A").Total = (Cc("45A").Cap1 / 30) * DiasTrabajaActual
                    Else
                        Cc("45A").Total = (Cc("45A").Cap1 / DiasMes) * DiasTrabajaActual
                    End If
                End If

                ' Company 005 prorates only for sucursal 005 and 012; other sucursales stay at 0.
                If Tr.ClaveCompania.Trim = "005" And Tr.ClaveSucursal.Trim = "005" Then
                    If Tr.CategoriaFactor.Trim = "C" Then
                        Cc("45A").Total = (Cc("45A").Cap1 / 30) * DiasTrabajaActual
                    Else
                        Cc("45A").Total = (Cc("45A").Cap1 / DiasMes) * DiasTrabajaActual
                    End If
                End If

                If Tr.ClaveCompania.Trim = "005" And Tr.ClaveSucursal.Trim = "012" Then
                    If Tr.CategoriaFactor.Trim = "C" Then
                        Cc("45A").Total = (Cc("45A").Cap1 / 30) * DiasTrabajaActual
                    Else
                        Cc("45A").Total = (Cc("45A").Cap1 / DiasMes) * DiasTrabajaActual
                    End If
                End If

                If Tr.ClaveCompania.Trim = "002" Or Tr.ClaveCompania.Trim = "003" Then
                    If Tr.CategoriaFactor.Trim = "C" Then
                        Cc("45A").Total = (Cc("45A").Cap1 / 30) * DiasTrabajaActual
                    Else
                        Cc("45A").Total = (Cc("45A").Cap1 / DiasMes) * DiasTrabajaActual
                    End If
                End If

                ' For 006, only category "S" prorates a captured value; a captured "C" worker
                ' keeps 0, because the computed rule runs only when nothing is captured.
                If Tr.ClaveCompania.Trim = "006" Then
                    If Tr.CategoriaFactor.Trim = "S" Then
                        Cc("45A").Total = (Cc("45A").Cap1 / DiasMes) * DiasTrabajaActual
                    End If
                End If

            Else

                ' Without a capture, only company 006 category "C" gets an amount; every other
                ' worker keeps the 0 set at the start.
                If Tr.ClaveCompania.Trim = "006" Then
                    If Tr.CategoriaFactor.Trim = "C" Then

                        ' Replaces the GetSalarioMinimo_ value with SalarioMinimoDf for this cap.
                        SalarioMinimo = gPARAMS02.SalarioMinimoDf
                        InsertSalarioMinimoVales = SalarioMinimo * DiasTrabajaActual
                        InsertSalarioMinimoVales = Round(InsertSalarioMinimoVales, 0)

                        ' 10% of daily salary per day; salary 400 over 15 days gives 600, reduced
                        ' to the rounded cap if that is lower.
                        Cc("45A").Total = (Tr.SueldoDiario * (10 / 100)) * DiasTrabajaActual
                        If Cc("45A").Total > InsertSalarioMinimoVales Then
                            Cc("45A").Total = InsertSalarioMinimoVales
                        End If

                    End If
                End If

            End If

            'Aclaracion: Solo se agrega como TOTAL del concepto no TOTAL del grupo PGR1
            '-- Aclaracion: no es consdierada en aguinaldo y PTU (Oficio DC2-A/435/2008)

            Cc("PGR1").Total += Cc("45A").Total

            ' PGR1 already includes this Total, and the concept is recorded as entirely taxable.
            Cc("45A").Exento = 0
            Cc("45A").Gravado = Cc("45A").Total - Cc("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Clave 046 Subsidio por incapacidad"
    ''' <summary>
    ''' Only when Subsidio_Incap is nonzero, takes the first nonzero capture: Cap1 as days at 40% of
    ''' daily salary, Cap2 as days at full salary, Cap3 as a fixed amount. If all three are 0, Total
    ''' keeps its prior value. The result is not added to PGR1.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_( _
  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
  ByVal mPERIODO As CLS_PERIODO, _
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then


                If Not c("46").Cap1 = 0 Then 'El cálculo de la incapacidad será del 40 por ciento del salario diario y dicho dato se tendrá que encontro calculado en el  Artículo 96, último párrafo: "Los días de incapacidad al sueldo se pagarán al 40% de su sueldo ordinario desde el primero hasta el tercero por cada enfermedad de los trabajadores que estuvieran inscritos, en los términos del artículo 114 fracción IX de la Ley..."
                    ' Salary 300 with Cap1 of 3 days gives 300 × 0.4 × 3 = 360.
                    c("46").Total = (Tr.SueldoDiario * (40 / 100)) * c("46").Cap1
                ElseIf Not c("46").Cap2 = 0 Then
                    c("46").Total = Tr.SueldoDiario * c("46").Cap2
                ElseIf Not c("46").Cap3 = 0 Then
                    c("46").Total = c("46").Cap3
                End If

                ' A setting of 1 makes the whole amount taxable; any other nonzero setting makes
                ' it all exempt.
                c("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, c("46").Total)
                c("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, c("46").Total, 0)

            End If


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CLAVE 050 EN OTRAS COMPAÑIAS"

    ''' <summary>
    ''' Takes the first nonzero capture as a fixed amount, adds it to PGR1 and marks it fully
    ''' taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DiasTrabajados As Double
            Dim DiasMes As Integer

            '********* DEVENGO *********
            If Not c("50").Cap1 = 0 Then
                c("50").Total = c("50").Cap1
            ElseIf Not c("50").Cap2 = 0 Then
                c("50").Total = c("50").Cap2
            ElseIf Not c("50").Cap3 = 0 Then
                c("50").Total = c("50").Cap3
            End If

            ' The Total is added even when no capture set it, and each call adds it again, so this
            ' must run once before the tax methods read PGR1.
            c("PGR1").Total += c("50").Total

            c("50").Exento = 0
            c("50").Gravado = c("50").Total - c("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "56B Rembolso Infonavit"

    ''' <summary>
    ''' Same first-nonzero-capture rule as concept 50: the amount is added to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            '********* DEVENGO *********

            'MONTO FIJO
            If Not c("56B").Cap1 = 0 Then
                c("56B").Total = c("56B").Cap1
            ElseIf Not c("56B").Cap2 = 0 Then
                c("56B").Total = c("56B").Cap2
            ElseIf Not c("56B").Cap3 = 0 Then
                c("56B").Total = c("56B").Cap3
            End If


            ' Each call adds to PGR1, so running this twice doubles the amount in the tax base.
            c("PGR1").Total += c("56B").Total

            c("56B").Exento = 0
            c("56B").Gravado = c("56B").Total - c("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

#End Region


#Region "CLAVE 51X REGLAMENTO 86 PARA DISEÑAR Y COCIDOS (PTU)"
    ''' <summary>
    ''' Computes concept 51B, the tax on PTU (08A) and on aguinaldo (31, 31A) when their Reglamento
    ''' is 86. Each amount is turned into a monthly equivalent, the extra tax it causes on top of
    ''' the monthly salary gives an effective rate, and that rate is applied to the full amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' IsptNormal holds the tax on salary alone; IsptColegial is reused for each lump amount.
        Dim IsptNormal As New CLS_IMPUESTOS
        Dim IsptNormalColegial As New CLS_IMPUESTOS 'Para calcular ispt COLEGIADO
        Dim IsptColegial As New CLS_IMPUESTOS

        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DiasMes As Integer
            Dim SalarioMes As Double

            Dim DColeg As Double

            DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Monthly salary always uses 30 days, whatever the month length.
            SalarioMes = mTRABAJADOR.SueldoDiario * 30

            Dim MontoDifencia As Double
            Dim TarifaDelMes As Double
            Dim TarifaParaColeg As Double
            Dim CalculoIsptMeses As Double

            Dim ISPT As Double
            Dim tmp As Double

            Dim MoneyPTU As Double
            Dim MoneyAguinaldo As Double


            '**********************************************************
            'Añadimos un mes a la base gravable actual
            '*********************************************************
            Dim MeseColeg As Double
            Dim ISPTCulto As Double

            Dim Aguinaldo As Double
            Dim PTU As Double

            Dim DocenteAguinaldo As Double

            ISPT = 0
            CalculoIsptMeses = 0

            ' Must run before the branches below, because each one subtracts IsptNormal.ISPT.
            IsptNormal.CalculoReglamento113_(SalarioMes)

            '----------------------------------------------------------------------------------------
            'Calculamos el ISR del PTU y del AGUINALDO, cada uno por separado
            '-----------------------------------------------------------------------------------------

            If c("51B").Capturado = True Then
                ' A captured 51B takes Cap1 directly and skips the whole calculation.
                c("51B").Total = c("51B").Cap1
            Else

                '-- PTU 

                If c("08A").Reglamento = 86 Then
                    MoneyPTU = c("08A").Total
                    ' PTU 3650 gives 3650 / 365 × 30.4 = 304; if the extra tax is 30.4, the rate
                    ' is 0.1 and the tax on PTU is 365.
                    DColeg = MoneyPTU / 365 * 30.4
                    MeseColeg = SalarioMes + DColeg
                    IsptColegial.CalculoReglamento113_(MeseColeg)
                    TarifaDelMes = IsptColegial.ISPT - IsptNormal.ISPT ' ISPT sobre los ingresos actuales del mes, ordinario más extraordinario.
                    ' A zero amount would make the rate divide by zero, so the tax is set to 0
                    ' instead.
                    If Not DColeg = 0 Then
                        TarifaParaColeg = TarifaDelMes / DColeg

                        CalculoIsptMeses = MoneyPTU * TarifaParaColeg

                    Else
                        CalculoIsptMeses = 0.0
                    End If
                Else
                    CalculoIsptMeses = 0
                End If


                '-- Aguinaldo
                If c("31").Reglamento = 86 Then
                    ' Only the part of 31 above EX31 is taxed here.
                    MoneyAguinaldo = c("31").Total - c("EX31").Total
                    DColeg = MoneyAguinaldo / 365 * 30.4
                    MeseColeg = SalarioMes + DColeg

                    IsptColegial.CalculoReglamento113_(MeseColeg)
                    TarifaDelMes = IsptColegial.ISPT - IsptNormal.ISPT ' ISPT sobre los ingresos actuales del mes, ordinario más extraordinario.

                    If Not DColeg = 0 Then
                        TarifaParaColeg = TarifaDelMes / DColeg
                        ISPT += MoneyAguinaldo * TarifaParaColeg
                    Else
                        ISPT += 0
                    End If
                Else
                    ISPT += 0
                End If

                If c("31A").Reglamento = 86 Then
                    ' 31A is taxed in full, with no exempt part subtracted.
                    MoneyAguinaldo = c("31A").Total
                    DColeg = MoneyAguinaldo / 365 * 30.4
                    MeseColeg = SalarioMes + DColeg

                    IsptColegial.CalculoReglamento113_(MeseColeg)
                    TarifaDelMes = IsptColegial.ISPT - IsptNormal.ISPT ' ISPT sobre los ingresos actuales del mes, ordinario más extraordinario.

                    If Not DColeg = 0 Then
                        TarifaParaColeg = TarifaDelMes / DColeg
                        ISPT += MoneyAguinaldo * TarifaParaColeg
                    Else
                        ISPT += 0
                    End If
                Else
                    ISPT += 0
                End If



                ' Adds the aguinaldo and PTU taxes; a negative sum is floored at 0.
                c("51B").Total = ISPT + CalculoIsptMeses
                If c("51B").Total < 0 Then c("51B").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "CLAVE 51 I.S.P.T."

    ''' <summary>
    ''' Computes tax and subsidy from the period's named table on PGR1, then splits the net into 51
    ''' (payable) or 51A (negative), with captures overriding.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Tr As CLS_TRABAJADORc = Nothing

        Try
            Tr = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Pd As CLS_PERIODO = mPERIODO
            ' PGR1 must already hold every taxable concept, so this runs after the methods that
            ' add to it.
            Dim BaseImpuestoGravable As Double = c("PGR1").Total
            Dim ISPT As Double = 0
            Dim SUBSIDIO As Double = 0

            Dim neto As Double

            '-- Obtenemos los Calculos del Impuesto
            '-- Mensual y del Subsidio
            If BaseImpuestoGravable > 0 Then
                ' Only a positive base is looked up; otherwise tax and subsidy are both 0.
                ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, BaseImpuestoGravable)
                SUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, BaseImpuestoGravable)
            End If

            c("IMP1").Total = ISPT
            c("CRED").Total = SUBSIDIO

            '4000 - 2500 - 3000 = -1500
            neto = c("IMP1").Total - c("CRED").Total

            'Asignar el Monto al Renglon correspondiente
            If neto > 0 Then
                ' A net of exactly 0 matches neither branch, so 51 and 51A keep their previous
                ' totals.
                c("51").Total = neto
                c("51A").Total = 0
            ElseIf neto < 0 Then
                c("51").Total = 0
                c("51A").Total = neto
            End If


            '-- 51 I.S.P.T.
            If c("51").Capturado Then
                ' A captured 51 clears 51A and takes the first nonzero capture; if all captures
                ' are 0, the computed 51 remains.
                c("51A").Total = 0
                If c("51").Cap1 <> 0 Then
                    c("51").Total = c("51").Cap1
                ElseIf c("51").Cap2 <> 0 Then
                    c("51").Total = c("51").Cap2
                ElseIf c("51").Cap3 <> 0 Then
                    c("51").Total = c("51").Cap3
                End If
            End If


            '-- 51A (-) I.S.P.T.
            If c("51A").Capturado Then
                ' Checked last, so when both 51 and 51A are captured, 51A wins and 51 is zeroed.
                c("51").Total = 0
                If c("51A").Cap1 <> 0 Then
                    c("51A").Total = c("51A").Cap1
                ElseIf c("51A").Cap2 <> 0 Then
                    c("51A").Total = c("51A").Cap2
                ElseIf c("51A").Cap3 <> 0 Then
                    c("51A").Total = c("51A").Cap3
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & Tr.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes monthly tax and credit on PGR1: at month end by reconciling against month-to-date
    ''' withholdings, otherwise by projecting the period to Diasproyectados days and prorating back.
    ''' The net goes into 51 or 51A.
    ''' </summary>
    Overridable Function d_51_ISPT_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Tr As CLS_TRABAJADORc = Nothing

        Try
            Tr = mTRABAJADOR
            Dim Cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Pd As CLS_PERIODO = mPERIODO
            Dim Ca As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim DiasPeriodo As Double
            Dim DiasDeTrabajoActual As Double
            Dim DiasTrabajaAcumulado As Double
            Dim DiasTrabajaTotales As Double

            Dim ImpuestoMensual As Double
            Dim subsidioMensual As Double
            Dim ImpuestoSubsidio As Double


            ' Days the period's income is projected to when this is not the month-end period.
            Dim Diasproyectados As Double = gPARAMS02.DiasProyecta

            '******** CALCULAMOS LOS DIAS TRABAJADOS EN EL MES ************

            DiasDeTrabajoActual = Cc("DVIG").Total + Cc("SEPD").Total + Cc("DPEND").Total + Cc("DVAC").Total + Cc("DIASC").Total
            ' Unlike the voucher methods, this count adds DIASC and ignores DIASO.
            DiasDeTrabajoActual = DiasDeTrabajoActual - Cc("DAUS").Total

            '  * Acumulamos el total de los dias trabajados en el mes
            DiasTrabajaAcumulado = Ca("DVIG").AcumuladoMensual + Ca("SEPD").AcumuladoMensual + Ca("DPEND").AcumuladoMensual + Ca("DVAC").AcumuladoMensual + Ca("DIASC").AcumuladoMensual
            DiasTrabajaAcumulado = DiasTrabajaAcumulado - Ca("DAUS").AcumuladoMensual

            ' Used as the divisor of the projection below.
            DiasTrabajaTotales = DiasDeTrabajoActual + DiasTrabajaAcumulado
            '***************************************************************


            '*********** CALCULO DEL ISPT_ **************************
            Dim ISPT As Double

            'Validar si el monto de PGR1 es mayor a 0 para calcular el valor

            Dim BaseGravablePGR1 As Double
            Dim DiasParaCalculoISPT As Double
            Dim DiasParaCalculoSubsidio As Double

            Dim DiasFaltantesSubsidio As Double

            Dim SubsidioDiario As Double

            Dim DiasFaltantesISPT As Double
            Dim MesesFaltantes As Double
            Dim InfonavitMonto As Double
            Dim TotalInfoTmp As Double
            Dim TotalInfo As Double

            Dim ImpuestoExcedente As Double
            Dim IsptTmp As Double
            Dim dc As Double


            Dim LI As Double
            Dim CF As Double
            Dim ExedenteBaseGravable As Double

            Dim ImpuestosAMes As Double


            Dim SumaTotalGravado As Double
            Dim ImpuestosAMes116 As Double

            Dim ISPT_ As Double


            '*************** EMPEZAMOS A CALCULAR EL ISPT************

            Dim TablaISR As CLS_TABLAS_IMPUESTOS
            Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS
            Dim TablaCredito As CLS_TABLAS_IMPUESTOS

            ' A non-positive PGR1 skips the tables and zeroes IMP1, SUBS and CRED.
            If Cc("PGR1").Total > 0 Then

                If Pd.IsMesFin Then
                    ' At month end the base is the month's accumulated PGR1 plus this period's.
                    ' Otherwise it is projected: with no previous PGR1, current 6000, 15 total
                    ' days and 30.4 projected days, the base is 6000 / 15 × 30.4 = 12160. No
                    ' current days gives 0.
                    BaseGravablePGR1 = IIf(DiasDeTrabajoActual > 0, _
                                Ca("PGR1").AcumuladoMensual + Cc("PGR1").Total, 0)
                Else
                    BaseGravablePGR1 = IIf(DiasDeTrabajoActual > 0, _
                    ((Tr.PGR1_anterior + Cc("PGR1").Total) / DiasTrabajaTotales) * Diasproyectados, 0)
                End If

                ' '----------- CALCULAMOS EL ISPT ACTUALIZADO_ ---------------
                If Cc("PGR1").Cap1 <> 0 Then
                    ' The first nonzero PGR1 capture replaces both PGR1 and the base, discarding
                    ' the projection.
                    Cc("PGR1").Total = Cc("PGR1").Cap1
                    BaseGravablePGR1 = Cc("PGR1").Total
                ElseIf Cc("PGR1").Cap2 <> 0 Then
                    Cc("PGR1").Total = Cc("PGR1").Cap2
                    BaseGravablePGR1 = Cc("PGR1").Total
                ElseIf Cc("PGR1").Cap3 <> 0 Then
                    Cc("PGR1").Total = Cc("PGR1").Cap3
                    BaseGravablePGR1 = Cc("PGR1").Total
                End If


                ' The bracket is chosen from the (possibly projected) base; the credit uses the
                ' table-115 row.
                TablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravablePGR1)
                TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravablePGR1)
                TablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravablePGR1)

                LI = TablaISR.LimiteInferior
                CF = TablaISR.CuotaFija
                ExedenteBaseGravable = TablaISR.Excedente / 100
                ' Base 10000, LI 8000, Excedente 10 and CF 500 give 2000 × 0.1 + 500 = 700.
                ImpuestosAMes = (BaseGravablePGR1 - LI) * ExedenteBaseGravable + CF

                If Pd.IsMesFin Then
                    ' At month end, tax already withheld this month is subtracted. Otherwise the
                    ' projected monthly tax is scaled back to the period: 700 / 30.4 × 15 ≈
                    ' 345.39.
                    ImpuestosAMes = ImpuestosAMes - Ca("IMP1").AcumuladoMensual
                Else
                    ImpuestosAMes = ImpuestosAMes / Diasproyectados * DiasDeTrabajoActual
                End If

                Cc("IMP1").Total = ImpuestosAMes
                ' A captured IMP1 takes Cap1 even when Cap1 is 0.
                If Cc("IMP1").Capturado Then Cc("IMP1").Total = Cc("IMP1").Cap1

                Cc("SUBS").Total = 0

                ImpuestoSubsidio = TablaCredito.CuotaFija

                If Pd.IsMesFin Then
                    ' At month end, credit already granted is subtracted, then the rest is
                    ' prorated by the period's days. For example, a credit of 400 minus 200
                    ' accumulated, over a 15-day period with 15 days worked, gives 200.
                    ImpuestoSubsidio = ImpuestoSubsidio - Ca("CRED").AcumuladoMensual
                    ImpuestoSubsidio = ImpuestoSubsidio / Pd.Dias * DiasDeTrabajoActual
                Else
                    ImpuestoSubsidio = ImpuestoSubsidio / Diasproyectados * DiasDeTrabajoActual
                End If

                Cc("CRED").Total = ImpuestoSubsidio

                If Cc("CRED").Capturado Then Cc("CRED").Total = Cc("CRED").Cap1

            Else
                ' No base means no tax and no credit for this period.
                Cc("IMP1").Total = 0
                Cc("SUBS").Total = 0
                Cc("CRED").Total = 0
            End If


            '4000 - 2500 - 3000 = -1500
            dc = Cc("IMP1").Total - Cc("CRED").Total

            'Asignar el Monto al Renglon correspondiente y 
            If dc > 0 Then
                ' As in the table version, a net of exactly 0 leaves 51 and 51A unchanged.
                Cc("51").Total = dc
                Cc("51A").Total = 0
            ElseIf dc < 0 Then
                Cc("51").Total = 0
                Cc("51A").Total = dc
            End If

            'Asignacion del Isr Manual 51
            If Cc("51").Capturado Then
                ' Unlike d_51_ISPT_SegunTabla, a captured 51 takes Cap1 even when it is 0.
                Cc("51").Total = Cc("51").Cap1
                Cc("51A").Total = 0
            End If

            'Asignacion del Isr Manual 51A
            If Cc("51A").Capturado Then
                ' Checked after 51, so a captured 51A overrides a captured 51.
                Cc("51").Total = 0
                Cc("51A").Total = Cc("51A").Cap1
            End If


        Catch ex As Exception
            ' Errors leave IMP1, CRED, 51 and 51A with whatever was written before the failure.
            MessageBox.Show("d_51_ISR_ (" & Tr.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


#End Region


End Class
