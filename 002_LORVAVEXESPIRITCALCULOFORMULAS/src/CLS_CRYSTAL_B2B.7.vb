' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' a concepts collection keyed by code strings, such as "45A", "PGR1", "IMP1" and "51". The
' perception methods fill their concept's Total from captured values or a formula, and most of
' them add it to "PGR1". The tax methods later read "PGR1" as the taxable base, so perceptions
' must run first. The tax methods compute "IMP1" and "CRED" from bracket tables, subtract already
' accrued month amounts taken from the annual collection's AcumuladoMensual, and place a positive
' net in "51" or a negative one in "51A". Each method catches its own exceptions and reports them
' in a message box instead of propagating them.
Imports System.Math
Imports LORVAVEX

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets "45A" to the captured Cap1, or otherwise to 10% of the daily wage times cycle days, and
    ''' caps it at GetSalarioMinimo_ times cycle days. For example, SueldoDiario 500 and 7 days give
    ''' 350; with a minimum of 200 the cap is 1400, so 350 stands. SueldoDiario 3000 would give
    ''' 2100, which is cut to 1400.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALEScol As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODOc As CLS_PERIODO = mPERIODO

            ' Both branches below overwrite this value, so the reset only matters if an exception
            ' is thrown before them.
            mCONCEPTOSc("45A").Total = 0

            TRABAJADOR.LoadKardexBasico()

            Dim DiasMes As Double = Date.DaysInMonth(Year(mPERIODOc.FechaInicial), Month(mPERIODOc.FechaInicial))

            ' Current-period days for the cycle, summed from four day-count concepts.
            Dim DiasCiclo As Double = mCONCEPTOSc("DVIG").Total + mCONCEPTOSc("DVAC").Total + mCONCEPTOSc("SEPD").Total + mCONCEPTOSc("DPEND").Total

            '============== Descontar las ausencias
            DiasCiclo -= mCONCEPTOSc("DAUS").Total - mCONCEPTOSc("DIASO").Total


            ' Day counts already accrued this month, read from the annual collection. Here both
            ' "DAUS" and "DIASO" are subtracted.
            Dim DiasCicloACUMU As Double = mANUALEScol("DVIG").AcumuladoMensual + mANUALEScol("DVAC").AcumuladoMensual + mANUALEScol("SEPD").AcumuladoMensual + mANUALEScol("DPEND").AcumuladoMensual


            DiasCicloACUMU -= mANUALEScol("DAUS").AcumuladoMensual + mANUALEScol("DIASO").AcumuladoMensual




            Dim DiasTrabajadosMes As Double = DiasCiclo + DiasCicloACUMU

            Dim MontoMensualSEMINIMO As Double = GetSalarioMinimo_(TRABAJADOR, mPERIODOc)
            ' The cap scales with DiasCiclo, so a cycle of zero days forces "45A" to zero even
            ' when a value is captured.
            Dim MontoMaximoCOMPON As Double = MontoMensualSEMINIMO * DiasCiclo
            ' Only Cap1 is read here, unlike the Cap1/Cap2/Cap3 chains used by the other concepts.
            If mCONCEPTOSc("45A").Capturado Then
                mCONCEPTOSc("45A").Total = mCONCEPTOSc("45A").Cap1

            Else
                mCONCEPTOSc("45A").Total = TRABAJADOR.SueldoDiario * DiasCiclo * 0.1
            End If

            If mCONCEPTOSc("45A").Total > MontoMaximoCOMPON Then
                mCONCEPTOSc("45A").Total = MontoMaximoCOMPON
            End If


            ' Adds to the shared taxable base. Running this method twice on the same collection
            ' adds the amount twice.
            mCONCEPTOSc("PGR1").Total += mCONCEPTOSc("45A").Total

            mCONCEPTOSc("45A").Exento = 0
            ' With Exento fixed at zero, the whole amount is taxable.
            mCONCEPTOSc("45A").Gravado = mCONCEPTOSc("45A").Total - mCONCEPTOSc("45A").Exento

            ' =============================================================


        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "46" from the first nonzero captured value. Cap1 counts days paid at 40% of the daily
    ''' wage, Cap2 counts days at the full wage, and Cap3 is a fixed amount. For example,
    ''' SueldoDiario 400 and Cap1 3 give 480. If all three are zero, Total keeps its previous value.
    ''' Unlike the other perceptions, this amount is not added to "PGR1".
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' A setting of 0 returns before anything is written, leaving "46" untouched.
            If gPARAMS02.Subsidio_Incap = 0 Then '0 - PAGA TODO
                Return Nothing
            End If

            If mCONCEPTOSc("46").Cap1 <> 0 Then
                mCONCEPTOSc("46").Total = TRABAJADOR.SueldoDiario * 0.4 * mCONCEPTOSc("46").Cap1
            ElseIf mCONCEPTOSc("46").Cap2 <> 0 Then
                mCONCEPTOSc("46").Total = TRABAJADOR.SueldoDiario * mCONCEPTOSc("46").Cap2
            ElseIf mCONCEPTOSc("46").Cap3 <> 0 Then
                mCONCEPTOSc("46").Total = mCONCEPTOSc("46").Cap3
            End If

            ' A setting of 1 makes the whole amount taxable. Any other nonzero setting makes it
            ' fully exempt.
            mCONCEPTOSc("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONCEPTOSc("46").Total) '1 - SOLO GRAVABLE
            mCONCEPTOSc("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCONCEPTOSc("46").Total, 0) '1 - SOLO GRAVABLE


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets "50" from the first nonzero of Cap1, Cap2 and Cap3. If all three are zero, the earlier
    ''' Total is kept and still added to "PGR1".
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOSc("50").Cap1 <> 0 Then
                mCONCEPTOSc("50").Total = mCONCEPTOSc("50").Cap1
            ElseIf mCONCEPTOSc("50").Cap2 <> 0 Then
                mCONCEPTOSc("50").Total = mCONCEPTOSc("50").Cap2
            ElseIf mCONCEPTOSc("50").Cap3 <> 0 Then
                mCONCEPTOSc("50").Total = mCONCEPTOSc("50").Cap3
            End If

            'TOTALES
            mCONCEPTOSc("PGR1").Total += mCONCEPTOSc("50").Total

            mCONCEPTOSc("50").Exento = 0
            mCONCEPTOSc("50").Gravado = mCONCEPTOSc("50").Total - mCONCEPTOSc("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture pattern as "50", applied to "56B": the first nonzero captured value becomes
    ''' Total, which is added to "PGR1" as fully taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOSc("56B").Cap1 <> 0 Then
                mCONCEPTOSc("56B").Total = mCONCEPTOSc("56B").Cap1
            ElseIf mCONCEPTOSc("56B").Cap2 <> 0 Then
                mCONCEPTOSc("56B").Total = mCONCEPTOSc("56B").Cap2
            ElseIf mCONCEPTOSc("56B").Cap3 <> 0 Then
                mCONCEPTOSc("56B").Total = mCONCEPTOSc("56B").Cap3
            End If

            'TOTALES
            mCONCEPTOSc("PGR1").Total += mCONCEPTOSc("56B").Total

            mCONCEPTOSc("56B").Exento = 0
            mCONCEPTOSc("56B").Gravado = mCONCEPTOSc("56B").Total - mCONCEPTOSc("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "51B", the extra tax on concepts "08A", "31" and "31A" flagged with Reglamento 86.
    ''' For each one, it spreads the base to a month (base/365*30.4) and taxes the monthly wage with
    ''' and without that slice. The difference divided by the slice gives a rate, which is applied
    ''' to the whole base. For example, SueldoDiario 300 gives TOTAL 9000; a base of 3650 gives a
    ''' slice of 304; a tax difference of 60.8 gives a rate of 0.2, so 730 results.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' The monthly wage is always taken as 30 daily wages, whatever the length of the
            ' period.
            Dim TOTAL As Double = mTRABAJADOR.SueldoDiario * 30

            Dim SUBTOTAL As Double = 0
            Dim ImpuestoBase As Double = 0
            Dim ImpuestoF As Double = 0
            Dim IMP1 As New CLS_IMPUESTOS
            Dim IMP2 As New CLS_IMPUESTOS
            Dim IMP3 As New CLS_IMPUESTOS

            ' Baseline tax on the wage alone, computed once and compared against IMP2 in all three
            ' blocks.
            IMP1.CalculoReglamento113_(TOTAL)

            ' A captured "51B" replaces the whole calculation with Cap1 and returns at once.
            If mCONCEPTOSc("51B").Capturado Then
                'NO CALCULA IMP1 E IMP2, YA QUE SE CONOCE EL IMPORTE
                mCONCEPTOSc("51B").Total = mCONCEPTOSc("51B").Cap1
                Return Nothing
            End If


            ' This block assigns SUBTOTAL, while the "31" and "31A" blocks add into ImpuestoF. The
            ' three results are summed at the end.
            If mCONCEPTOSc("08A").Reglamento = 86 Then
                ImpuestoBase = mCONCEPTOSc("08A").Total

                '========================================================
                Dim Proporcional = ImpuestoBase / 365 * 30.4
                Dim IngresoTotal = TOTAL + Proporcional
                IMP2.CalculoReglamento113_(IngresoTotal)

                Dim Diferencia = IMP2.ISPT - IMP1.ISPT
                ' Proporcional is zero exactly when the base is zero, and this guard avoids
                ' dividing by it.
                If Proporcional <> 0 Then
                    Dim ISPT_Proporcion = Diferencia / Proporcional
                    SUBTOTAL = ImpuestoBase * ISPT_Proporcion
                Else
                    SUBTOTAL = 0
                End If

                '===========================================================================
            Else
                SUBTOTAL = 0
            End If

            '_____________________________________________________________________________
            If mCONCEPTOSc("31").Reglamento = 86 Then
                ' For "31" only the part above "EX31" counts as the base.
                ImpuestoBase = mCONCEPTOSc("31").Total - mCONCEPTOSc("EX31").Total
                '========================================================
                Dim Proporcional = ImpuestoBase / 365 * 30.4
                Dim IngresoTotal = TOTAL + Proporcional
                ' IMP2 is recalculated with this block's income before its ISPT is read, so
                ' reusing the object between blocks carries over no value.
                IMP2.CalculoReglamento113_(IngresoTotal)

                Dim Diferencia_ = IMP2.ISPT - IMP1.ISPT
                If Proporcional <> 0 Then
                    Dim ISPT_Proporcion = Diferencia_ / Proporcional
                    ImpuestoF += ImpuestoBase * ISPT_Proporcion
                Else
                    ImpuestoF += 0
                End If
                '===========================================================================
            Else
                ImpuestoF += 0
            End If

            '_____________________________________________________________________________
            If mCONCEPTOSc("31A").Reglamento = 86 Then
                ImpuestoBase = mCONCEPTOSc("31A").Total
                '========================================================
                Dim Proporcional = ImpuestoBase / 365 * 30.4
                Dim IngresoTotal = TOTAL + Proporcional
                IMP2.CalculoReglamento113_(IngresoTotal)

                Dim Diferencia = IMP2.ISPT - IMP1.ISPT
                If Proporcional <> 0 Then
                    Dim ISPT_Proporcion = Diferencia / Proporcional
                    ImpuestoF += ImpuestoBase * ISPT_Proporcion
                Else
                    ImpuestoF += 0
                End If
                '===========================================================================
            Else
                ImpuestoF += 0
            End If

            mCONCEPTOSc("51B").Total = ImpuestoF + SUBTOTAL
            ' A negative base, such as "EX31" larger than "31", yields a negative amount, which is
            ' clamped to zero here.
            If mCONCEPTOSc("51B").Total < 0 Then
                mCONCEPTOSc("51B").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Taxes "PGR1" directly, using the tax and subsidy tables named by the period's Tabla_Ispt,
    ''' with no projection. The net of "IMP1" minus "CRED" then goes to "51" or "51A".
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the Catch can include the worker's Clave in its message.
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim Gravado As Double = mCONCEPTOSc("PGR1").Total
            Dim ISPT As Double = 0
            Dim Credito As Double = 0

            ' A base of zero or less leaves ISPT and Credito at zero, so both "IMP1" and "CRED"
            ' become zero.
            If Gravado > 0 Then
                ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, Gravado)
                Credito = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, Gravado)
            End If

            mCONCEPTOSc("IMP1").Total = ISPT
            mCONCEPTOSc("CRED").Total = Credito
            Dim IMPUESTO = mCONCEPTOSc("IMP1").Total - mCONCEPTOSc("CRED").Total


            ' A net of exactly zero matches neither branch, so "51" and "51A" keep whatever values
            ' they held before.
            If IMPUESTO > 0 Then
                mCONCEPTOSc("51").Total = IMPUESTO
                mCONCEPTOSc("51A").Total = 0
            ElseIf IMPUESTO < 0 Then
                mCONCEPTOSc("51").Total = 0
                mCONCEPTOSc("51A").Total = IMPUESTO
            End If

            ' A captured "51" takes the first nonzero Cap value and clears "51A".
            If mCONCEPTOSc("51").Capturado Then
                mCONCEPTOSc("51A").Total = 0
                If mCONCEPTOSc("51").Cap1 <> 0 Then
                    mCONCEPTOSc("51").Total = mCONCEPTOSc("51").Cap1
                ElseIf mCONCEPTOSc("51").Cap2 <> 0 Then
                    mCONCEPTOSc("51").Total = mCONCEPTOSc("51").Cap2
                ElseIf mCONCEPTOSc("51").Cap3 <> 0 Then
                    mCONCEPTOSc("51").Total = mCONCEPTOSc("51").Cap3
                End If
            End If

            ' This check runs after the one for "51", so when both are captured "51A" wins and
            ' "51" is zeroed.
            If mCONCEPTOSc("51A").Capturado Then
                mCONCEPTOSc("51").Total = 0
                If mCONCEPTOSc("51A").Cap1 <> 0 Then
                    mCONCEPTOSc("51A").Total = mCONCEPTOSc("51A").Cap1
                ElseIf mCONCEPTOSc("51A").Cap2 <> 0 Then
                    mCONCEPTOSc("51A").Total = mCONCEPTOSc("51A").Cap2
                ElseIf mCONCEPTOSc("51A").Cap3 <> 0 Then
                    mCONCEPTOSc("51A").Total = mCONCEPTOSc("51A").Cap3
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Projects the period's taxable income to DiasProyecta days, taxes it with table 113 and
    ''' scales the tax back to the cycle's days. At month end it taxes the month's real total
    ''' instead and subtracts "IMP1" already accrued. The credit from table 115 is prorated in the
    ''' same way. The net then goes to "51" or "51A".
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOc As CLS_PERIODO = mPERIODO

            Dim mANUALEScol As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim IMPUESTO As Double
            Dim ISPT As Double


            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta

            'APLICACION DE CALCULO DE ISR CON PROYECCION DE DIAS


            'Dias Vigentes + Septimo Dia + Dias Pendientes + Dias Vacaciones + Dias Cotizados
            Dim DiasCiclo As Double = mCONCEPTOSc("DVIG").Total + mCONCEPTOSc("SEPD").Total + mCONCEPTOSc("DPEND").Total + mCONCEPTOSc("DVAC").Total + mCONCEPTOSc("DIASC").Total

            DiasCiclo -= mCONCEPTOSc("DAUS").Total

            'Dias Ciclo Acumulados
            Dim DiasCicloACUMU As Double = mANUALEScol("DVIG").AcumuladoMensual + mANUALEScol("SEPD").AcumuladoMensual + mANUALEScol("DPEND").AcumuladoMensual + mANUALEScol("DVAC").AcumuladoMensual + mANUALEScol("DIASC").AcumuladoMensual
            DiasCicloACUMU -= mANUALEScol("DAUS").AcumuladoMensual


            'DIAS TRABAJADOS
            Dim DiasTrabajadosMes As Double = DiasCiclo + DiasCicloACUMU


            'calculo de impuesto a retener
            Dim ISPT_GRAVADO As Double
            If mCONCEPTOSc("PGR1").Total > 0 Then
                If mPERIODOc.IsMesFin Then
                    ' IIf evaluates both arguments, but Double division by zero gives infinity or
                    ' NaN rather than throwing, so a DiasCiclo of 0 still yields 0.
                    ISPT_GRAVADO = IIf(DiasCiclo > 0, (mANUALEScol("PGR1").AcumuladoMensual + mCONCEPTOSc("PGR1").Total), 0)
                Else
                    ' Example: PGR1_anterior 0, current "PGR1" 3500, 7 days and DiasProyecta 30.4
                    ' give a projected base of 15200.
                    ISPT_GRAVADO = IIf(DiasCiclo > 0, ((TRABAJADOR.PGR1_anterior + mCONCEPTOSc("PGR1").Total) / DiasCiclo * DiasProyecta), 0)
                End If

                ' A captured "PGR1" replaces both the concept and the base, and the captured
                ' amount is used as is, without projection.
                If mCONCEPTOSc("PGR1").Cap1 <> 0 Then
                    mCONCEPTOSc("PGR1").Total = mCONCEPTOSc("PGR1").Cap1
                    ISPT_GRAVADO = mCONCEPTOSc("PGR1").Total
                ElseIf mCONCEPTOSc("PGR1").Cap2 <> 0 Then
                    mCONCEPTOSc("PGR1").Total = mCONCEPTOSc("PGR1").Cap2
                    ISPT_GRAVADO = mCONCEPTOSc("PGR1").Total
                ElseIf mCONCEPTOSc("PGR1").Cap3 <> 0 Then
                    mCONCEPTOSc("PGR1").Total = mCONCEPTOSc("PGR1").Cap3
                    ISPT_GRAVADO = mCONCEPTOSc("PGR1").Total
                End If

                ' Each table is looked up by the base. Table 113 supplies the lower limit, fixed
                ' fee and excess percentage, and table 115 supplies the fixed amount used as the
                ' credit.
                Dim TablaImps = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT_GRAVADO)
                Dim TablaSubsd = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT_GRAVADO)
                Dim TablaSps = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT_GRAVADO)


                Dim LimiteInf As Double = TablaImps.LimiteInferior
                Dim CuotaFija As Double = TablaImps.CuotaFija
                Dim TExcedente As Double = TablaImps.Excedente / 100

                Dim Credito_CuotaFija As Double

                ' Example: base 15200, LimiteInferior 10000, CuotaFija 500 and Excedente 20 give
                ' 5200*0.2+500 = 1540.
                ISPT = (ISPT_GRAVADO - LimiteInf) * TExcedente + CuotaFija

                If mPERIODOc.IsMesFin Then
                    ISPT -= mANUALEScol("IMP1").AcumuladoMensual
                Else
                    ' Scales the projected tax back to the cycle: 1540/30.4*7 gives about 354.6.
                    ISPT = ISPT / DiasProyecta * DiasCiclo
                End If

                mCONCEPTOSc("IMP1").Total = ISPT
                ' A captured "IMP1" overrides the computed value after it is set, using Cap1 only.
                If mCONCEPTOSc("IMP1").Capturado Then
                    mCONCEPTOSc("IMP1").Total = mCONCEPTOSc("IMP1").Cap1
                End If


                mCONCEPTOSc("SUBS").Total = 0

                Credito_CuotaFija = TablaSps.CuotaFija
                If mPERIODOc.IsMesFin Then
                    Credito_CuotaFija -= mANUALEScol("CRED").AcumuladoMensual
                    ' At month end, the credit left after subtracting accrued "CRED" is prorated
                    ' by the period's Dias, not by DiasProyecta.
                    Credito_CuotaFija = Credito_CuotaFija / mPERIODOc.Dias * DiasCiclo
                Else
                    Credito_CuotaFija = Credito_CuotaFija / DiasProyecta * DiasCiclo
                End If

                mCONCEPTOSc("CRED").Total = Credito_CuotaFija
                If mCONCEPTOSc("CRED").Capturado Then
                    mCONCEPTOSc("CRED").Total = mCONCEPTOSc("CRED").Cap1
                End If

            Else
                mCONCEPTOSc("IMP1").Total = 0
                mCONCEPTOSc("SUBS").Total = 0
                mCONCEPTOSc("CRED").Total = 0
            End If

            ' A zero net leaves "51" and "51A" unchanged. The captures below read only Cap1, and
            ' "51A" is checked last, so it wins.
            IMPUESTO = mCONCEPTOSc("IMP1").Total - mCONCEPTOSc("CRED").Total
            If IMPUESTO > 0 Then
                mCONCEPTOSc("51").Total = IMPUESTO
                mCONCEPTOSc("51A").Total = 0
            ElseIf IMPUESTO < 0 Then
                mCONCEPTOSc("51").Total = 0
                mCONCEPTOSc("51A").Total = IMPUESTO
            End If

            If mCONCEPTOSc("51").Capturado Then
                mCONCEPTOSc("51").Total = mCONCEPTOSc("51").Cap1
                mCONCEPTOSc("51A").Total = 0
            End If

            If mCONCEPTOSc("51A").Capturado Then
                mCONCEPTOSc("51").Total = 0
                mCONCEPTOSc("51A").Total = mCONCEPTOSc("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's taxable income by repeating the current "PGR1" for each remaining
    ''' period and adding the amount already accrued. It taxes that total, subtracts accrued "IMP1"
    ''' and "CRED", and divides the remainder evenly across the remaining periods. For example,
    ''' SecuenciasMes 4 and SecuenciaActual 2 give 3 periods. With "PGR1" 4000 and 4000 accrued, the
    ''' base is 16000. A tax of 2000 less 500 accrued leaves 1500, so 500 is withheld.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOc As CLS_PERIODO = mPERIODO

            Dim mANUALEScol As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim ISPT_TOTAL As Double
            Dim ISPT As Double

            Dim DiasMes As Integer = mPERIODOc.SecuenciasMes - mPERIODOc.SecuenciaActual + 1
            ' Keeps the divisor positive for the division of "IMP1" and "CRED" after the tax is
            ' computed.
            If DiasMes <= 0 Then DiasMes = 1
            Dim CREDITO As Double
            ' A captured Cap1 is used as the whole monthly base with no projection, but the
            ' resulting tax is still divided by DiasMes.
            If mCONCEPTOSc("PGR1").Capturado Then
                mCONCEPTOSc("PGR1").Total = mCONCEPTOSc("PGR1").Cap1
                ISPT_TOTAL = mCONCEPTOSc("PGR1").Total
            Else
                ISPT_TOTAL = mCONCEPTOSc("PGR1").Total * DiasMes + mANUALEScol("PGR1").AcumuladoMensual
            End If

            'calculo de impuesto a retener
            If mCONCEPTOSc("PGR1").Total > 0 Then

                Dim TablaImps = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT_TOTAL)
                Dim TablaSubsd = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT_TOTAL)
                Dim TablaSps = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT_TOTAL)

                If mCONCEPTOSc("IMP1").Capturado Then
                    'SE CAPTURO
                    mCONCEPTOSc("IMP1").Total = mCONCEPTOSc("IMP1").Cap1
                Else
                    Dim LimiteInf As Double = TablaImps.LimiteInferior
                    Dim CuotaFija As Double = TablaImps.CuotaFija
                    Dim TExcedente As Double = TablaImps.Excedente / 100
                    ISPT = (ISPT_TOTAL - LimiteInf) * TExcedente + CuotaFija
                    ISPT -= mANUALEScol("IMP1").AcumuladoMensual
                    mCONCEPTOSc("IMP1").Total = ISPT
                End If

                If mCONCEPTOSc("CRED").Capturado Then
                    mCONCEPTOSc("CRED").Total = mCONCEPTOSc("CRED").Cap1
                Else
                    Dim Credito_CuotaFija As Double = TablaSps.CuotaFija
                    CREDITO = Credito_CuotaFija - mANUALEScol("CRED").AcumuladoMensual
                    mCONCEPTOSc("CRED").Total = CREDITO
                End If

                ' Applied to captured and computed values alike, so a captured "IMP1" or "CRED" is
                ' also split across the remaining periods.
                mCONCEPTOSc("IMP1").Total = mCONCEPTOSc("IMP1").Total / DiasMes
                mCONCEPTOSc("CRED").Total = mCONCEPTOSc("CRED").Total / DiasMes

            Else
                mCONCEPTOSc("IMP1").Total = 0
                mCONCEPTOSc("CRED").Total = 0
                mCONCEPTOSc("SUBS").Total = 0
            End If

            Dim IMPUESTO = mCONCEPTOSc("IMP1").Total - mCONCEPTOSc("CRED").Total
            If IMPUESTO > 0 Then
                mCONCEPTOSc("51").Total = IMPUESTO
                mCONCEPTOSc("51A").Total = 0
            ElseIf IMPUESTO < 0 Then
                mCONCEPTOSc("51").Total = 0
                mCONCEPTOSc("51A").Total = IMPUESTO
            End If

            If mCONCEPTOSc("51").Capturado Then
                If mCONCEPTOSc("51").Cap1 <> 0 Then
                    mCONCEPTOSc("51").Total = mCONCEPTOSc("51").Cap1
                ElseIf mCONCEPTOSc("51").Cap2 <> 0 Then
                    mCONCEPTOSc("51").Total = mCONCEPTOSc("51").Cap2
                ElseIf mCONCEPTOSc("51").Cap3 <> 0 Then
                    mCONCEPTOSc("51").Total = mCONCEPTOSc("51").Cap3
                End If
                mCONCEPTOSc("51A").Total = 0
            End If

            If mCONCEPTOSc("51A").Capturado Then
                If mCONCEPTOSc("51A").Cap1 <> 0 Then
                    mCONCEPTOSc("51A").Total = mCONCEPTOSc("51A").Cap1
                ElseIf mCONCEPTOSc("51A").Cap2 <> 0 Then
                    mCONCEPTOSc("51A").Total = mCONCEPTOSc("51A").Cap2
                ElseIf mCONCEPTOSc("51A").Cap3 <> 0 Then
                    mCONCEPTOSc("51A").Total = mCONCEPTOSc("51A").Cap3
                End If
                mCONCEPTOSc("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'Proyeccion 20/oct/2015
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOc As CLS_PERIODO = mPERIODO

            Dim mANUALEScol As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim ISPT_TOTAL As Double

            Dim DiasMes As Double = mPERIODOc.SecuenciasMes - mPERIODOc.SecuenciaActual + 1
            If DiasMes <= 0 Then DiasMes = 1
            Dim Diaspago As Integer
            Dim DiasOb As Double
            Dim Diasproys As Integer

            ' Any category other than "SEMANAL" is treated as 15 days per period.
            Diaspago = IIf(mPERIODOc.Categoria = "SEMANAL", 7, 15)

            '========================================================== obtenemos todos los dias del mes
            Dim Sueldo_MIXTO As Double = IIf(mPERIODOc.IsMesFin, 0, DiasMes * Diaspago)
            If Sueldo_MIXTO > 0 Then
                Sueldo_MIXTO = Sueldo_MIXTO - Diaspago
            End If

            '========================================================== obtenemos las veces que se le pago al TRABAJADOR
            DiasOb = IIf(mPERIODOc.IsMesFin, 0, DiasMes * Diaspago)
            ' Days in all of the month's periods: 28 for 4 weekly periods.
            Diasproys = mPERIODOc.SecuenciasMes * Diaspago


            '======== SUSTITUIDO
            Dim DiasCicloD = mCONCEPTOSc("DVIG").Total + mCONCEPTOSc("SEPD").Total + mCONCEPTOSc("DVAC").Total
            '========
            Dim DiasCiclo As Integer = DiasCicloD + mANUALEScol("DVIG").AcumuladoMensual + mANUALEScol("SEPD").AcumuladoMensual + mANUALEScol("DVAC").AcumuladoMensual


            If mCONCEPTOSc("PGR1").Capturado Then
                mCONCEPTOSc("PGR1").Total = mCONCEPTOSc("PGR1").Cap1
                ISPT_TOTAL = mCONCEPTOSc("PGR1").Total
            Else
                ' Example: "PGR1" 3500, 3500 accrued, SueldoDiario 500 and 14 future days give a
                ' base of 14000.
                ISPT_TOTAL = mCONCEPTOSc("PGR1").Total + mANUALEScol("PGR1").AcumuladoMensual + TRABAJADOR.SueldoDiario * Sueldo_MIXTO
            End If

            If mCONCEPTOSc("PGR1").Total > 0 Then

                Dim TablaImps = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT_TOTAL)
                Dim TablaSubsd = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT_TOTAL)
                Dim TablaSps = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT_TOTAL)

                If mCONCEPTOSc("IMP1").Capturado Then
                    mCONCEPTOSc("IMP1").Total = mCONCEPTOSc("IMP1").Cap1
                Else
                    Dim LimiteInf As Double = TablaImps.LimiteInferior
                    Dim CuotaFija As Double = TablaImps.CuotaFija
                    Dim TExcedente As Double = TablaImps.Excedente / 100
                    Dim Impu = (ISPT_TOTAL - LimiteInf) * TExcedente + CuotaFija
                    ' Only "SEMANAL" and "QUINCENAL" set "IMP1" here. For any other category, an
                    ' uncaptured "IMP1" keeps its previous Total.
                    If mPERIODOc.Categoria = "SEMANAL" Then
                        If mPERIODOc.IsMesFin Then
                            ' With no days at all, neither current nor accrued, the tax is zero.
                            If DiasCiclo + DiasCicloD = 0 Then
                                mCONCEPTOSc("IMP1").Total = 0
                            Else
                                mCONCEPTOSc("IMP1").Total = Impu - mANUALEScol("IMP1").AcumuladoMensual
                            End If

                        Else
                            If DiasCiclo + DiasCicloD = 0 Then
                                mCONCEPTOSc("IMP1").Total = 0
                            Else
                                ' Example: a monthly tax of 1400, less 300 accrued, gives 1100;
                                ' divided by 21 and multiplied by 7 current days, this gives about
                                ' 366.67. DiasOb is zero only at month end, and those branches do
                                ' not divide by it.
                                mCONCEPTOSc("IMP1").Total = (Impu - mANUALEScol("IMP1").AcumuladoMensual) / DiasOb * DiasCicloD
                            End If

                        End If
                    End If
                    If mPERIODOc.Categoria = "QUINCENAL" Then
                        If mPERIODOc.IsMesFin Then
                            If DiasCiclo + DiasCicloD = 0 Then
                                mCONCEPTOSc("IMP1").Total = 0
                            Else
                                mCONCEPTOSc("IMP1").Total = Impu - mANUALEScol("IMP1").AcumuladoMensual
                            End If


                        Else
                            If DiasCiclo + DiasCicloD = 0 Then
                                mCONCEPTOSc("IMP1").Total = 0
                            Else
                                ' In this branch the accrued "IMP1" is not subtracted before
                                ' prorating, unlike the weekly branch.
                                mCONCEPTOSc("IMP1").Total = Impu / DiasOb * DiasCicloD

                            End If

                        End If

                    End If


                End If

                If mCONCEPTOSc("CRED").Capturado Then
                    mCONCEPTOSc("CRED").Total = mCONCEPTOSc("CRED").Cap1
                Else
                    Dim Credito_CuotaFija As Double = TablaSps.CuotaFija

                    ' A zero credit from the table skips both category branches and goes to the
                    ' reversal below.
                    If Credito_CuotaFija > 0 Then
                        If mPERIODOc.Categoria = "SEMANAL" Then


                            If mPERIODOc.IsMesFin Then
                                If DiasCiclo + DiasCicloD = 0 Then
                                    mCONCEPTOSc("CRED").Total = 0
                                Else
                                    mCONCEPTOSc("CRED").Total = Credito_CuotaFija - mANUALEScol("CRED").AcumuladoMensual
                                End If


                            Else
                                If DiasCiclo + DiasCicloD = 0 Then
                                    mCONCEPTOSc("CRED").Total = 0
                                Else
                                    mCONCEPTOSc("CRED").Total = (Credito_CuotaFija - mANUALEScol("CRED").AcumuladoMensual) / DiasOb * DiasCicloD

                                End If
                            End If

                        End If

                        If mPERIODOc.Categoria = "QUINCENAL" Then
                            If mPERIODOc.IsMesFin Then
                                If DiasCiclo + DiasCicloD = 0 Then
                                    mCONCEPTOSc("CRED").Total = 0
                                Else
                                    mCONCEPTOSc("CRED").Total = Credito_CuotaFija - mANUALEScol("CRED").AcumuladoMensual
                                End If


                            Else
                                If DiasCiclo + DiasCicloD = 0 Then
                                    mCONCEPTOSc("CRED").Total = 0
                                Else
                                    mCONCEPTOSc("CRED").Total = Credito_CuotaFija / DiasOb * DiasCicloD
                                End If

                            End If

                        End If

                    Else


                        mCONCEPTOSc("CRED").Total = 0
                        If mANUALEScol("CRED").AcumuladoMensual > 0 Then
                            ' Any credit already accrued this month is reversed by setting a
                            ' negative "CRED" of the same size.
                            mCONCEPTOSc("CRED").Total = mANUALEScol("CRED").AcumuladoMensual * -1
                        End If
                    End If

                End If

            Else
                mCONCEPTOSc("IMP1").Total = 0
                mCONCEPTOSc("CRED").Total = 0
            End If

            ''=======================================

            Dim IMPUESTO = mCONCEPTOSc("IMP1").Total - mCONCEPTOSc("CRED").Total
            If IMPUESTO > 0 Then
                mCONCEPTOSc("51").Total = IMPUESTO
                mCONCEPTOSc("51A").Total = 0
            ElseIf IMPUESTO < 0 Then
                mCONCEPTOSc("51").Total = 0
                mCONCEPTOSc("51A").Total = IMPUESTO
            End If
            ' Outside month end, any nonzero "51A" is cleared, and "CRED" is set equal to "IMP1"
            ' so their difference is zero.
            If mPERIODOc.IsMesFin = False And mCONCEPTOSc("51A").Total <> 0 Then
                mCONCEPTOSc("51").Total = 0
                mCONCEPTOSc("51A").Total = 0
                mCONCEPTOSc("CRED").Total = mCONCEPTOSc("IMP1").Total
            End If

            If mPERIODOc.IsMesFin = True And mCONCEPTOSc("51A").Total < 0 Then
                ' At month end a negative result is scaled by worked days over the month's
                ' scheduled days. For example, -280/28 with 26 days gives -260, while 28 of 28
                ' days leaves it at -280.
                mCONCEPTOSc("51A").Total = mCONCEPTOSc("51A").Total / Diasproys * (mANUALEScol("DVIG").AcumuladoMensual + mANUALEScol("SEPD").AcumuladoMensual + DiasCicloD)
            End If

            ' Captured values override everything above. "51A" is checked last, so it wins if both
            ' are captured.
            If mCONCEPTOSc("51").Capturado Then
                If mCONCEPTOSc("51").Cap1 <> 0 Then
                    mCONCEPTOSc("51").Total = mCONCEPTOSc("51").Cap1
                ElseIf mCONCEPTOSc("51").Cap2 <> 0 Then
                    mCONCEPTOSc("51").Total = mCONCEPTOSc("51").Cap2
                ElseIf mCONCEPTOSc("51").Cap3 <> 0 Then
                    mCONCEPTOSc("51").Total = mCONCEPTOSc("51").Cap3
                End If
                mCONCEPTOSc("51A").Total = 0
            End If

            If mCONCEPTOSc("51A").Capturado Then
                If mCONCEPTOSc("51A").Cap1 <> 0 Then
                    mCONCEPTOSc("51A").Total = mCONCEPTOSc("51A").Cap1
                ElseIf mCONCEPTOSc("51A").Cap2 <> 0 Then
                    mCONCEPTOSc("51A").Total = mCONCEPTOSc("51A").Cap2
                ElseIf mCONCEPTOSc("51A").Cap3 <> 0 Then
                    mCONCEPTOSc("51A").Total = mCONCEPTOSc("51A").Cap3
                End If
                mCONCEPTOSc("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


End Class
