' Computes the income-tax withholding concepts of a payroll run (51, 51A, 51B, 51C, IMP1, SUBS,
' CRED and the 51D to 51J adjustments) by reading and overwriting `Total`, `Cap1`-`Cap3`, `Exento`
' and `Gravado` on the shared `CLS_COLLECTION_CONCEPTOS` passed to every method. Tax amounts come
' from `CLS_TABLAS_IMPUESTOS` bracket lookups or from
' `CLS_IMPUESTOS.CalculoReglamento113SinSubsEmp_`, and manually captured values replace computed
' ones. Several methods write the same concepts: `d_51x_REGLAMENTO_86_` zeroes 51, 51A, IMP1 and
' CRED in some periods, and both `d_51xx_REGLAMENTO_79_` and `d_51C_AJUSTE_CREDITO_` set 51C, so
' the order in which the caller runs them decides the final values. Every method catches its own
' exceptions, shows them in a message box and returns nothing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports LORVAVEX.ESPIRIT.CLS_FORMULAS
Imports MinetraModel.cplx
Imports MinetraModel.cplx.nomina
Imports MinetraModel.cplx.proyecto.personajes
Imports MinetraModel.HrAplicacion
Imports MinetraModel.HrNomina
Imports MinetraModel.HrPrestamos
Imports MinetraModel.HrProcesos

Partial Public Class CLS_CALDENOR2
    Implements I_FORMULARIO

    ''' <summary>
    ''' Scales taxable income PGR1 to a 30.4166-day base, looks up the tax, subsidy and credit
    ''' brackets for that base, and scales each result back by the monthly salary. It writes IMP1,
    ''' SUBS, SUBN and CRED, then nets them into 51 (positive balance) or 51A (non-positive
    ''' balance). Most concepts let a nonzero Cap1, Cap2 or Cap3, taken in that order, replace the
    ''' computed total.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DATOS As CLS_TRABAJADORc
        Dim tConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mPeriodoNomina As CLS_PERIODO
        Dim tISPT As DataTable
        Dim tLimiteInferior As Double
        Dim tCuotaFija As Double
        Dim tExcedente As Double
        Dim mISPRSINSUBEMP As Double
        Dim tLimiteInferiorSubsidio As Double
        Dim tCuotaSubsidio As Double
        Dim tCuotaAdicionalSA As Double
        Dim mSUBEMPSA As Double
        Dim mISPTSA As Double
        Dim mPorcentajeISPT As Double
        Dim mporcentajeSUBEM As Double
        Dim tCuotaCredito As Double
        Dim tBaseGravable113 As Double
        Try
            DATOS = mTRABAJADOR
            tConceptos = mCONCEPTOS
            mPeriodoNomina = mPERIODO

            Dim mDIASPERIODO As Double = gPARAMS02.DiasProyecta
            ' Every division and scaling below uses this fixed 30.4166, so the value read from
            ' `gPARAMS02.DiasProyecta` on the line above has no effect.
            mDIASPERIODO = 30.4166
            '---------------------------------------------  SUELDO MENSUAL
            Dim mSUELDOMENSUAL As Double
            ' The monthly salary is both the divisor that builds the base and the multiplier that
            ' turns each table result back into money, so the same figure appears on both sides of
            ' the calculation.
            mSUELDOMENSUAL = tConceptos("DNOM").Total + tConceptos("DPEND").Total

            'TOMA EL TOTAL DE PERCEPCIONES PARA CALCULAR EL SUBSIDIO
            tBaseGravable113 = (tConceptos("PGR1").Total / mSUELDOMENSUAL) * mDIASPERIODO


            'AGREGAR AQUI LA CAPTURA MANUAL DE LAS PERCEPCIONES GRABLES 1
            If tConceptos("PGR1").Cap1 <> 0 Then
                ' A captured PGR1 replaces the total and the base is rebuilt from it, so the
                ' bracket lookups below see the captured amount. Cap1 wins over Cap2, and Cap2
                ' over Cap3. This branch does not check `Capturado`.
                tConceptos("PGR1").Total = tConceptos("PGR1").Cap1
                tBaseGravable113 = (tConceptos("PGR1").Total / mSUELDOMENSUAL) * mDIASPERIODO
            ElseIf tConceptos("PGR1").Cap2 <> 0 Then
                tConceptos("PGR1").Total = tConceptos("PGR1").Cap2
                tBaseGravable113 = (tConceptos("PGR1").Total / mSUELDOMENSUAL) * mDIASPERIODO
            ElseIf tConceptos("PGR1").Cap3 <> 0 Then
                tConceptos("PGR1").Total = tConceptos("PGR1").Cap3
                tBaseGravable113 = (tConceptos("PGR1").Total / mSUELDOMENSUAL) * mDIASPERIODO
            End If

            Dim mTABLA_IMPUESTOS113 As CLS_TABLAS_IMPUESTOS
            Dim mTABLA_IMPUESTOS114 As CLS_TABLAS_IMPUESTOS
            Dim mtablaImpuestos15 As CLS_TABLAS_IMPUESTOS

            ' All three lookups use the same base. For example, salary 6000 with PGR1 9000 gives a
            ' base of 9000/6000*30.4166 = 45.62.
            mTABLA_IMPUESTOS113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(tBaseGravable113)
            mTABLA_IMPUESTOS114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(tBaseGravable113)
            mtablaImpuestos15 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(tBaseGravable113)

            'CALCULO SIN SUBSIDIO AL EMPLEO
            '------------------------------------------------------------
            tLimiteInferior = mTABLA_IMPUESTOS113.LimiteInferior
            tCuotaFija = mTABLA_IMPUESTOS113.CuotaFija
            tExcedente = mTABLA_IMPUESTOS113.Excedente / 100
            ' Bracket formula: (base - lower limit) * marginal percent / 100 + fixed quota. This
            ' gives the tax on the day-scaled base before any subsidy.
            mISPRSINSUBEMP = ((tBaseGravable113 - tLimiteInferior) * tExcedente) + tCuotaFija

            ' Converts the tax back to a monthly amount. With salary 6000, a tax of 2 on the
            ' 30.4166 base becomes 2/30.4166*6000, about 394.5.
            tConceptos("IMP1").Total = (mISPRSINSUBEMP / mDIASPERIODO) * mSUELDOMENSUAL
            ' A captured IMP1 replaces the computed tax only when `Capturado` is set and one
            ' capture slot is nonzero. Otherwise the formula result stays.
            If tConceptos("IMP1").Capturado Then
                If tConceptos("IMP1").Cap1 <> 0 Then
                    tConceptos("IMP1").Total = tConceptos("IMP1").Cap1
                ElseIf tConceptos("IMP1").Cap2 <> 0 Then
                    tConceptos("IMP1").Total = tConceptos("IMP1").Cap2
                ElseIf tConceptos("IMP1").Cap3 <> 0 Then
                    tConceptos("IMP1").Total = tConceptos("IMP1").Cap3
                End If
            End If

            'CALCULO CON SUBSIDIO AL EMPLEO
            '------------------------------------------------------------
            tLimiteInferiorSubsidio = mTABLA_IMPUESTOS114.LimiteInferior
            tCuotaSubsidio = mTABLA_IMPUESTOS114.CuotaFija
            tCuotaAdicionalSA = mTABLA_IMPUESTOS114.Excedente / 100
            ' The marginal percent from the tax table (`tExcedente`) and the one from the subsidy
            ' table are multiplied together here, and the result is scaled by
            ' `gPARAMS02.FactorSubcidio`.
            mSUBEMPSA = ((((tBaseGravable113 - tLimiteInferiorSubsidio) * tExcedente * tCuotaAdicionalSA) + tCuotaSubsidio) * gPARAMS02.FactorSubcidio)

            ' SUBS receives the factored part of the subsidy.
            tConceptos("SUBS").Total = (mSUBEMPSA / mDIASPERIODO) * mSUELDOMENSUAL
            ' SUBN receives the part the factor removed, that is the full subsidy times (1 -
            ' factor). With factor 0.6, SUBS gets 60% and SUBN 40% of the same scaled amount.
            tConceptos("SUBN").Total = (((((tBaseGravable113 - tLimiteInferiorSubsidio) * tExcedente * tCuotaAdicionalSA) + tCuotaSubsidio) - mSUBEMPSA) / mDIASPERIODO) * mSUELDOMENSUAL

            'CREDITO AL SALARIO
            '------------------------------------------------------------
            tCuotaCredito = mtablaImpuestos15.CuotaFija
            ' The credit uses only the fixed quota of its bracket, scaled like the tax. A nonzero
            ' capture slot below replaces it whether or not `Capturado` is set.
            tConceptos("CRED").Total = (tCuotaCredito / mDIASPERIODO) * mSUELDOMENSUAL
            If tConceptos("CRED").Cap1 <> 0 Then
                tConceptos("CRED").Total = tConceptos("CRED").Cap1
            ElseIf tConceptos("CRED").Cap2 <> 0 Then
                tConceptos("CRED").Total = tConceptos("CRED").Cap2
            ElseIf tConceptos("CRED").Cap3 <> 0 Then
                tConceptos("CRED").Total = tConceptos("CRED").Cap3
            End If

            '----------------------------------------------------------------
            Dim mTOTAL51 = tConceptos("IMP1").Total - (tConceptos("SUBS").Total + tConceptos("CRED").Total)

            ' Tax minus (subsidy + credit) goes to exactly one of 51 or 51A, and the other is set
            ' to 0. For example, IMP1 500, SUBS 200 and CRED 100 give 51 = 200. IMP1 250 gives 51A
            ' = -50.
            If mTOTAL51 > 0 Then
                tConceptos("51").Total = mTOTAL51
                tConceptos("51A").Total = 0
            Else
                tConceptos("51").Total = 0
                tConceptos("51A").Total = mTOTAL51
            End If

            ' <--- AGREGAR DE AQUI PARA CAPTURA MANUAL 
            If tConceptos("51").Capturado Then
                ' An override of 51 needs `Capturado`. It replaces 51 but does not clear the 51A
                ' value set above.
                If tConceptos("51").Cap1 <> 0 Then
                    tConceptos("51").Total = tConceptos("51").Cap1

                ElseIf tConceptos("51").Cap2 <> 0 Then
                    tConceptos("51").Total = tConceptos("51").Cap2

                ElseIf tConceptos("51").Cap3 <> 0 Then
                    tConceptos("51").Total = tConceptos("51").Cap3

                End If
            End If
            ' Unlike 51, 51A takes any nonzero capture slot without checking `Capturado`.
            If tConceptos("51A").Cap1 <> 0 Then
                tConceptos("51A").Total = tConceptos("51A").Cap1

            ElseIf tConceptos("51A").Cap2 <> 0 Then
                tConceptos("51A").Total = tConceptos("51A").Cap2

            ElseIf tConceptos("51A").Cap3 <> 0 Then
                tConceptos("51A").Total = tConceptos("51A").Cap3

            End If
            'HASTA AQUI VA LA CAPTURA MANUAL 


        Catch ex As Exception
            ' `DATOS` is assigned at the top of the Try block, so the message names the worker's
            ' key.
            MessageBox.Show("d_51_ISPT_SA_ (" & DATOS.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes ISR on concepts 30, 21 and 29 with the marginal-rate method, but only for concepts
    ''' whose `Reglamento` is 86. The concept amount is spread into a monthly share, the tax on
    ''' (monthly income + share) minus the tax on the monthly income alone gives a rate, and that
    ''' rate applies to the whole amount. The three results are summed into 51B unless 51B is
    ''' captured.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tConceptos As CLS_COLLECTION_CONCEPTOS

        Dim tIngresoMensual As Double
        Dim tVacacionesPeriodoGravado As Double
        Dim tVacacionesPeriodoExcento2 As Double
        Dim tISRVacPeriodoGravado As Double
        Dim mISPT As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim tIngresoProyectado As Double
        Dim tVacacionesProGravado As Double
        Dim tVacacionesProExcento As Double
        Dim tBaseGravadaProyectado As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim IngresoGravVac86Proy As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim IsptProyectado As Double
        Dim TasaISPT As Double
        Dim ImpGravVac86Proy As Double
        Dim ImpExcVac86 As Double
        Dim tVacacionesProGravadaa As Double
        Dim tISRPTUPeriodoGravado As Double
        Dim tISRPreAntPeriodoGravado As Double
        Dim tISRFInPeriodoGravado As Double
        Dim tDiasPeriodosPromedio As Integer
        Dim mDiasPeriodo As Double
        Dim tSDIARIO As Double


        Try
            tConceptos = mCONCEPTOS

            tISRPTUPeriodoGravado = 0
            tISRVacPeriodoGravado = 0
            tVacacionesPeriodoExcento2 = 0
            tISRPreAntPeriodoGravado = 0


            ' Both the monthly income and the yearly proration (amount/365*30) use a fixed 30
            ' days, regardless of the period's real length.
            tDiasPeriodosPromedio = 30

            ' This ISPT on the plain monthly income is the baseline subtracted from every
            ' projected tax below.
            tIngresoMensual = mTRABAJADOR.SueldoDiario * tDiasPeriodosPromedio
            '''-------- FUNCION QUE CONTIENE EL CALCULO DEL SISTEMA DE PAGOS REGLAMENTO PONE MENSUAL
            mISPT.CalculoReglamento113SinSubsEmp_(tIngresoMensual)
            'FORMULA PARA GRATIFICACIONES ANUALES ART.74

            'CALCULO ISR AGUINALDO
            If tConceptos("30").Reglamento = 86 Then

                ' When 51B is captured, its Cap1 is used as the concept-30 tax. Cap1 is also
                ' copied to the 51B total at the end.
                If tConceptos("51B").Capturado Then
                    tISRVacPeriodoGravado = tConceptos("51B").Cap1
                Else
                    ' Only the taxable part (30 minus its exempt EX30) is projected. For example,
                    ' 3650 taxable gives a share of 3650/365*30 = 300. If the extra tax on those
                    ' 300 is 30, the rate is 0.1 and the tax is 365.
                    tVacacionesPeriodoGravado = tConceptos("30").Total - tConceptos("EX30").Total
                    tIngresoProyectado = (tVacacionesPeriodoGravado / 365) * tDiasPeriodosPromedio
                    tVacacionesProGravado = tIngresoMensual + tIngresoProyectado
                    tBaseGravadaProyectado.CalculoReglamento113SinSubsEmp_(tVacacionesProGravado)
                    IsptProyectado = tBaseGravadaProyectado.ISPT - mISPT.ISPT
                    ' A zero share would divide by zero, so the tax is set to 0 instead.
                    If tIngresoProyectado <> 0 Then
                        TasaISPT = IsptProyectado / tIngresoProyectado
                        tISRVacPeriodoGravado = tVacacionesPeriodoGravado * TasaISPT
                    Else
                        tISRVacPeriodoGravado = 0

                    End If

                    ' The concept-30 tax is dropped when either 890Z or 590Z is captured and
                    ' either one has a nonzero Cap1. The two tests may be met by different
                    ' concepts.
                    If (tConceptos("890Z").Capturado Or tConceptos("590Z").Capturado) And
                    (tConceptos("890Z").Cap1 <> 0 Or tConceptos("590Z").Cap1 <> 0) Then
                        tISRVacPeriodoGravado = 0
                    End If
                End If
            Else
                tISRVacPeriodoGravado = 0

            End If

            'VACACIONES EXCENTO POR 2 (SOLO MENSUAL)
            'FORMULA PARA VACACIONES EXENTO 2

            If tConceptos("21").Reglamento = 86 Then
                ' Same projection for concept 21, using its taxable part (21 minus EX21). It has
                ' no 51B capture shortcut and no 890Z/590Z check.
                ImpGravVac86Proy = tConceptos("21").Total - tConceptos("EX21").Total
                ImpExcVac86 = ImpGravVac86Proy / 365 * tDiasPeriodosPromedio
                tVacacionesProGravadaa = tIngresoMensual + ImpExcVac86
                ' `IngresoGravVac86Proy` is reused for concept 29 below. Each call recomputes its
                ' ISPT before it is read.
                IngresoGravVac86Proy.CalculoReglamento113SinSubsEmp_(tVacacionesProGravadaa)
                IsptProyectado = IngresoGravVac86Proy.ISPT - mISPT.ISPT
                If ImpExcVac86 <> 0 Then
                    TasaISPT = IsptProyectado / ImpExcVac86
                    tVacacionesPeriodoExcento2 = ImpGravVac86Proy * TasaISPT
                Else
                    tVacacionesPeriodoExcento2 = 0
                End If
            Else
                tVacacionesPeriodoExcento2 = 0

            End If

            'INGRESO ACUMULABLE Y NO ACUMULABLE POR SEPARACION 

            'CALCULO

            If tConceptos("29").Reglamento = 86 Then
                ' Concept 29 is projected on its full total, with no exempt amount subtracted.
                ImpGravVac86Proy = tConceptos("29").Total
                ImpExcVac86 = ImpGravVac86Proy / 365 * tDiasPeriodosPromedio
                tVacacionesProGravadaa = tIngresoMensual + ImpExcVac86
                IngresoGravVac86Proy.CalculoReglamento113SinSubsEmp_(tVacacionesProGravadaa)
                IsptProyectado = IngresoGravVac86Proy.ISPT - mISPT.ISPT
                If ImpExcVac86 <> 0 Then
                    TasaISPT = IsptProyectado / ImpExcVac86
                    tISRPTUPeriodoGravado = ImpGravVac86Proy * TasaISPT
                Else
                    tISRPTUPeriodoGravado = 0
                End If
            Else
                tISRPTUPeriodoGravado = 0

            End If

            If tConceptos("51B").Capturado Then
                tConceptos("51B").Total = tConceptos("51B").Cap1
            Else
                ' The pre-tax term stays 0 in every path. A negative sum is floored at 0, so 51B
                ' never ends negative unless it is captured.
                tConceptos("51B").Total = tISRVacPeriodoGravado + tVacacionesPeriodoExcento2 + tISRPTUPeriodoGravado + tISRPreAntPeriodoGravado
                If tConceptos("51B").Total < 0 Then tConceptos("51B").Total = 0
            End If

            ' In periods flagged `IsEspecial` but not `IsEspecial2`, the ordinary withholding
            ' concepts are cleared, overwriting anything `d_51_ISPT_SA_` put there.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                tConceptos("51A").Total = 0
                tConceptos("51").Total = 0
                tConceptos("IMP1").Total = 0
                tConceptos("CRED").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CALDENOR2.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 51C tax on PGR3 at the worker's effective monthly rate, unless 51C is captured.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mISPT As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Dim mDiasPeriodo As Integer
        Dim mSalario As Double
        Dim mTasaISPT As Double = 0.0
        Dim mIsptPromogado As Double

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("51C")

            ' For a captured 51C, the first nonzero of Cap1, Cap2 and Cap3 wins. If all are zero,
            ' the total is forced to 0 rather than left as is.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' The month length comes from the period's start date. For example, a 31-day month
                ' with `SueldoDiario` 200 gives a salary of 6200.
                mDiasPeriodo = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mSalario = mTRABAJADOR.SueldoDiario * mDiasPeriodo

                mISPT.CalculoReglamento113SinSubsEmp_(mSalario)

                ' Effective rate is total tax / salary. With tax 620 on 6200 the rate is 0.1, so
                ' PGR3 1000 yields 100.
                mTasaISPT = mISPT.ISPT / mSalario

                Dim mGravado As Double
                mGravado = mCONCEPTOS("PGR3").Total

                mIsptPromogado = mGravado * mTasaISPT

                ' A negative result, which follows from a negative PGR3, goes to concept 800 as a
                ' positive amount, and 51C is set to 0.
                If mIsptPromogado < 0 Then
                    mCONCEPTOS("800").Total = mIsptPromogado * -1
                    mCONCEPTO.Total = 0
                Else
                    mCONCEPTO.Total = mIsptPromogado
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Moves a captured 51D annual adjustment into 890Z (negative Cap1, stored as a positive
    ''' amount) or 590Z (positive Cap1). It then clears every 51D field and its `Capturado` flag, so
    ''' a second call finds nothing to move.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("51D")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    If mCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mCONCEPTO.Cap1 * -1
                    ElseIf mCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mCONCEPTO.Cap1
                    End If
                End If

                ' The reset happens even when Cap1 is 0, so a captured but empty 51D is simply
                ' discarded.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Replaces 51B with its first nonzero capture slot (Cap1, then Cap2, then Cap3) without
    ''' checking `Capturado`. If all are zero, the existing total stays.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tConceptos As CLS_COLLECTION_CONCEPTOS
            tConceptos = mCONCEPTOS

            If tConceptos("51B").Cap1 <> 0 Then
                tConceptos("51B").Total = tConceptos("51B").Cap1

            ElseIf tConceptos("51B").Cap2 <> 0 Then
                tConceptos("51B").Total = tConceptos("51B").Cap2

            ElseIf tConceptos("51B").Cap3 <> 0 Then
                tConceptos("51B").Total = tConceptos("51B").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from Cap1 when captured (0 if Cap1 is 0). Otherwise it discounts pending 51C
    ''' balances from the saldos collection.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' A Nothing saldos collection leaves 51C untouched.
                If Not mSALDOS Is Nothing Then
                    Dim mSALDO As CLS_SALDOS
                    Dim temp As Double
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' Takes the scheduled discount when the balance covers it, otherwise
                            ' the whole balance. Balance 500 with discount 200 adds 200 and leaves
                            ' 300. Balance 150 with discount 200 adds 150 and leaves 0.
                            temp = mSALDO.Saldo - mSALDO.Descuento
                            ' Uses += onto whatever 51C already holds, so several matching saldos
                            ' add up. The concept's `Saldo` keeps only the remainder of the last
                            ' matching one.
                            mCONCEPTOS("51C").Total += IIf(temp > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(temp > 0, temp, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces 51E with its first nonzero capture slot in Cap1, Cap2, Cap3 order, without checking
    ''' `Capturado`. With all slots zero, the current total is kept.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tConceptos As CLS_COLLECTION_CONCEPTOS
            tConceptos = mCONCEPTOS

            If tConceptos("51E").Cap1 <> 0 Then
                tConceptos("51E").Total = tConceptos("51E").Cap1

            ElseIf tConceptos("51E").Cap2 <> 0 Then
                tConceptos("51E").Total = tConceptos("51E").Cap2

            ElseIf tConceptos("51E").Cap3 <> 0 Then
                tConceptos("51E").Total = tConceptos("51E").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1 as its total, even when Cap1 is 0. `Exento` and `Gravado` are
    ''' cleared on every call, whether or not the concept is captured.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '********************************************************
        'd_51B_ISR_RLISR_ART_148142_ =			[130]			
        '********************************************************									
        Try
            Dim tConceptos As CLS_COLLECTION_CONCEPTOS
            tConceptos = mCONCEPTOS

            If tConceptos("51B").Capturado Then
                tConceptos("51B").Total = tConceptos("51B").Cap1
            End If
            tConceptos("51B").Exento = 0
            tConceptos("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51C. Because this also writes 51C, calling it after `d_51xx_REGLAMENTO_79_`
    ''' or `d_51C_AJUSTE_CREDITO_` replaces their total only when 51C is captured.
    ''' </summary>
    Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '********************************************************
        'd_51C_ISR_INDEM_ =			[351]						
        '********************************************************
        Try
            Dim tConceptos As CLS_COLLECTION_CONCEPTOS
            tConceptos = mCONCEPTOS

            If tConceptos("51C").Capturado Then
                tConceptos("51C").Total = tConceptos("51C").Cap1
            End If
            tConceptos("51C").Exento = 0
            tConceptos("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51D. Note that `d_51D_AjusteAnualIspt` clears `Capturado`, so if it ran
    ''' first this method only resets `Exento` and `Gravado`.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '********************************************************
        'd_51D_ISR_AJUSTE_ANUAL_ =				[360]						
        '********************************************************
        Try
            Dim tConceptos As CLS_COLLECTION_CONCEPTOS
            tConceptos = mCONCEPTOS

            If tConceptos("51D").Capturado Then
                tConceptos("51D").Total = tConceptos("51D").Cap1
            End If
            tConceptos("51D").Exento = 0
            tConceptos("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51E: Cap1 when captured, then `Exento` and `Gravado` set to 0.
    ''' </summary>
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '********************************************************
        'd_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ =	[361]						
        '********************************************************
        Try
            Dim tConceptos As CLS_COLLECTION_CONCEPTOS
            tConceptos = mCONCEPTOS

            If tConceptos("51E").Capturado Then
                tConceptos("51E").Total = tConceptos("51E").Cap1
            End If
            tConceptos("51E").Exento = 0
            tConceptos("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51G to 10% of concept 01A on every call, with no capture override. For example, 01A
    ''' 1000 gives 51G 100.
    ''' </summary>
    Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc
            mTRABAJADOR2 = mTRABAJADOR
            Dim tConceptos As CLS_COLLECTION_CONCEPTOS
            tConceptos = mCONCEPTOS
            Dim mPeriodoNomina As CLS_PERIODO
            mPeriodoNomina = mPERIODO
            Dim mANUALecomiso As CLS_COLLECTION_CONCEPTOS
            mANUALecomiso = mANUALES

            Dim tHonorarios As Double
            Dim tISRHonorarios As Double

            tHonorarios = tConceptos("01A").Total
            tISRHonorarios = tHonorarios * 0.1
            tConceptos("51G").Total = tISRHonorarios
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51H: Cap1 when captured, with `Exento` and `Gravado` always cleared.
    ''' </summary>
    Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '********************************************************
        'd_51H_ISR_RET_HON_ASIMILABL_ = 			[494]						
        '********************************************************
        Try
            Dim tConceptos As CLS_COLLECTION_CONCEPTOS
            tConceptos = mCONCEPTOS

            If tConceptos("51H").Capturado Then
                tConceptos("51H").Total = tConceptos("51H").Cap1
            End If
            tConceptos("51H").Exento = 0
            tConceptos("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51I: Cap1 when captured, with `Exento` and `Gravado` always cleared.
    ''' </summary>
    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '********************************************************
        'd_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ =		[362]						
        '********************************************************
        Try
            Dim tConceptos As CLS_COLLECTION_CONCEPTOS
            tConceptos = mCONCEPTOS

            If tConceptos("51I").Capturado Then
                tConceptos("51I").Total = tConceptos("51I").Cap1
            End If
            tConceptos("51I").Exento = 0
            tConceptos("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, 51J is 16% of 01A stored as a negative amount. For example, 01A 1000
    ''' gives -160.
    ''' </summary>
    Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '********************************************************
        'd_51J_IVA_CAUSADO_HONORARIOS_ =			[511]						
        '********************************************************
        Try
            Dim tConceptos As CLS_COLLECTION_CONCEPTOS
            tConceptos = mCONCEPTOS

            If tConceptos("51J").Capturado Then
                tConceptos("51J").Total = tConceptos("51J").Cap1
            Else
                ' The sign is flipped here, and `d_51F_IVA_RETENIDO_` flips it back, so that
                ' method depends on this one having run first.
                tConceptos("51J").Total = tConceptos("01A").Total * 0.16 * -1
            End If
            tConceptos("51J").Exento = 0
            tConceptos("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, 51F is two thirds of 51J with the sign reversed. For example, 51J of -160
    ''' gives 51F of about 106.67.
    ''' </summary>
    Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 mSALDOS As CLS_SALDOS_COLLECTION,
                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '********************************************************
        'd_51F_IVA_RETENIDO_ =	[512]						
        '********************************************************
        Try
            Dim tConceptos As CLS_COLLECTION_CONCEPTOS
            tConceptos = mCONCEPTOS

            If tConceptos("51F").Capturado Then
                tConceptos("51F").Total = tConceptos("51F").Cap1
            Else
                tConceptos("51F").Total = tConceptos("51J").Total / 3 * 2 * -1
            End If
            tConceptos("51F").Exento = 0
            tConceptos("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
