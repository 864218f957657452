' Computes single payroll concepts for one worker and one period by reading and writing entries of
' a concept collection keyed by short codes. The perception routines (45A, 46, 50, 56B) set their
' own Total, add it to the running taxable base PGR1 and mark the whole amount as taxable. The tax
' routines then read PGR1 to fill IMP1, CRED, 51 and 51A, so they see only what was added to PGR1
' before they run. Manual capture (Capturado, Cap1 to Cap3) overrides computed values, and several
' routines assign the class-level manuales collection as shared state. No function returns a value
' of its own; on an exception a message box is shown, and the collection keeps whatever was
' written before the failure.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Prorates concept 45A over the days counted in the period, either from a captured monthly
    ''' amount or, for one company and category, from the daily salary with a cap.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim DIAS, DIAS_MES, DIAS_MESA As Double
        Dim FALTANTES, FALTANTES_A As Double
        Dim DN, DF, DFactor As Double
        Dim SMRZ As Double
        Dim SMRZ_MP, SMRZ_PT As Double
        Dim wSalarioMinimoDf As Double
        Try

            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            manuales = mANUALES
            periodo = mPERIODO

            ' The total is reset first, so a worker matching no company or category branch below
            ' ends with 45A at zero rather than a stale total being added to PGR1 again.
            conceptos("45A").Total = 0
            trabajador.LoadKardexBasico()


            ' Calendar days of the month in which the period starts, for example 31 for a 31-day
            ' month; used as the divisor for categories other than C.
            DIAS_MES = Date.DaysInMonth(Year(periodo.FechaInicial), Month(periodo.FechaInicial))

            ' Paid days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO; for example 15 + 0 + 0 + 0
            ' - 2 + 0 gives 13.
            DIAS = conceptos("DVIG").Total + conceptos("DVAC").Total + conceptos("SEPD").Total + conceptos("DPEND").Total
            DIAS = DIAS - conceptos("DAUS").Total
            DIAS = DIAS + conceptos("DIASO").Total


            FALTANTES_A = manuales("DVIG").AcumuladoMensual + manuales("DVAC").AcumuladoMensual + manuales("SEPD").AcumuladoMensual + manuales("DPEND").AcumuladoMensual
            FALTANTES_A = FALTANTES_A - manuales("DAUS").AcumuladoMensual
            FALTANTES_A = FALTANTES_A + manuales("DIASO").AcumuladoMensual


            DFactor = DIAS + FALTANTES_A


            wSalarioMinimoDf = GetSalarioMinimo_(trabajador, periodo)
            SMRZ = wSalarioMinimoDf * DIAS
            SMRZ = Math.Round(SMRZ, 0)

            ' A captured 45A treats Cap1 as a monthly amount: category C divides by a fixed 30,
            ' other categories by DIAS_MES. With Cap1 3000 and DIAS 15, C gives 1500, while others
            ' in a 31-day month give about 1451.61. Company 005 is covered only for branches 005
            ' and 012, and company 006 only for category S; every other combination keeps 45A at
            ' zero.
            If conceptos("45A").Capturado Then

                If trabajador.ClaveCompania.Trim = "001" Or trabajador.ClaveCompania.Trim = "004" Then
                    If trabajador.CategoriaFactor.Trim = "C" Then
                        conceptos("45A").Total = (conceptos("45A").Cap1 / 30) * DIAS
                    Else
                        conceptos("45A").Total = (conceptos("45A").Cap1 / DIAS_MES) * DIAS
                    End If
                End If
                If trabajador.ClaveCompania.Trim = "005" And trabajador.ClaveSucursal.Trim = "005" Then
                    If trabajador.CategoriaFactor.Trim = "C" Then
                        conceptos("45A").Total = (conceptos("45A").Cap1 / 30) * DIAS
                    Else
                        conceptos("45A").Total = (conceptos("45A").Cap1 / DIAS_MES) * DIAS
                    End If
                End If
                If trabajador.ClaveCompania.Trim = "005" And trabajador.ClaveSucursal.Trim = "012" Then
                    If trabajador.CategoriaFactor.Trim = "C" Then
                        conceptos("45A").Total = (conceptos("45A").Cap1 / 30) * DIAS
                    Else
                        conceptos("45A").Total = (conceptos("45A").Cap1 / DIAS_MES) * DIAS
                    End If
                End If
                If trabajador.ClaveCompania.Trim = "002" Or trabajador.ClaveCompania.Trim = "003" Then
                    If trabajador.CategoriaFactor.Trim = "C" Then
                        conceptos("45A").Total = (conceptos("45A").Cap1 / 30) * DIAS
                    Else
                        conceptos("45A").Total = (conceptos("45A").Cap1 / DIAS_MES) * DIAS
                    End If
                End If
                If trabajador.ClaveCompania.Trim = "006" Then
                    If trabajador.CategoriaFactor.Trim = "S" Then
                        conceptos("45A").Total = (conceptos("45A").Cap1 / DIAS_MES) * DIAS
                    End If
                End If

            Else

                ' Without a capture, only company 006 category C gets an amount: 10 percent of the
                ' daily salary per day, capped at the global minimum times DIAS, rounded to units.
                ' A daily salary of 500 over 15 days gives 750; with a minimum of 200 the cap is
                ' 3000, so no cap applies.
                If trabajador.ClaveCompania.Trim = "006" Then
                    If trabajador.CategoriaFactor.Trim = "C" Then
                        wSalarioMinimoDf = gPARAMS02.SalarioMinimoDf
                        SMRZ = wSalarioMinimoDf * DIAS
                        SMRZ = Math.Round(SMRZ, 0)
                        conceptos("45A").Total = trabajador.SueldoDiario * 0.1 * DIAS
                        If conceptos("45A").Total > SMRZ Then conceptos("45A").Total = SMRZ
                    End If
                End If

            End If

            ' 45A feeds the taxable base and is fully taxable: Exento is zero, so Gravado equals
            ' Total.
            conceptos("PGR1").Total += conceptos("45A").Total
            conceptos("45A").Exento = 0
            conceptos("45A").Gravado = conceptos("45A").Total - conceptos("45A").Exento


        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function


    'Subsidio por Incapacidad

    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc

        Try
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR

            If Not conceptos("46").Cap1 = 0 Then
                conceptos("46").Total = trabajador.SueldoDiario * 0.4 * conceptos("46").Cap1

            ElseIf Not conceptos("46").Cap2 = 0 Then
                conceptos("46").Total = trabajador.SueldoDiario * conceptos("46").Cap2
            ElseIf Not conceptos("46").Cap3 = 0 Then
                conceptos("46").Total = conceptos("46").Cap3
            End If

            conceptos("PGR1").Total += conceptos("46").Total

            conceptos("46").Exento = 0
            conceptos("46").Gravado = conceptos("46").Total - conceptos("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 or Cap3 into concept 50 with no arithmetic, then adds
    ''' it to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim DN, DFactor, DF As Double
        Dim PGR1_Factor, PGR1 As Double
        Dim Dias As Integer

        Dim SueldoNetoTabla, DSS, DSSD_PT As Double
        Dim SDR, ROI, SS, PFR, RB, CCF, ANT, VAC As Double


        Dim IMP1 As CLS_IMPUESTOS
        Dim IMP2TC As CLS_IMPUESTOS
        Dim IMP2DF As CLS_IMPUESTOS
        Dim IMP2 As Double

        Dim MASD, MASD_IMP As Double

        Dim wSalarioMinimoDf As Double
        Dim SMRZ As Double

        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try

            conceptos = mCONCEPTOS

            If Not conceptos("50").Cap1 = 0 Then
                conceptos("50").Total = conceptos("50").Cap1
            ElseIf Not conceptos("50").Cap2 = 0 Then
                conceptos("50").Total = conceptos("50").Cap2
            ElseIf Not conceptos("50").Cap3 = 0 Then
                conceptos("50").Total = conceptos("50").Cap3
            End If

            conceptos("PGR1").Total += conceptos("50").Total
            conceptos("50").Exento = 0
            conceptos("50").Gravado = conceptos("50").Total - conceptos("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 50: the first nonzero capture becomes the 56B total, which is added
    ''' to PGR1 with Exento zero.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            conceptos = mCONCEPTOS

            If Not conceptos("56B").Cap1 = 0 Then
                conceptos("56B").Total = conceptos("56B").Cap1
            ElseIf Not conceptos("56B").Cap2 = 0 Then
                conceptos("56B").Total = conceptos("56B").Cap2
            ElseIf Not conceptos("56B").Cap3 = 0 Then
                conceptos("56B").Total = conceptos("56B").Cap3
            End If

            conceptos("PGR1").Total += conceptos("56B").Total
            conceptos("56B").Exento = 0
            conceptos("56B").Gravado = conceptos("56B").Total - conceptos("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B, the tax attributed to PTU (08A) and to concepts 31 and 31A when their
    ''' Reglamento is 86. Each amount is turned into a monthly equivalent (amount / 365 * 30.4). The
    ''' tax on SD30 plus that equivalent, minus the tax on SD30 alone, gives a marginal rate, and
    ''' that rate is applied to the full amount. For example, PTU 3650 gives a monthly equivalent of
    ''' 304; if the tax rises by 30.4, the rate is 0.1 and p is 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim DF As Integer
        Dim IMP1, IMP2, I31, I31A, I08A As Double
        Dim SD30 As Double
        Dim CalcISR_PTU As New CLS_IMPUESTOS
        Dim CalcISR_B As New CLS_IMPUESTOS
        Dim CalcISR_A As New CLS_IMPUESTOS

        Dim i, p, IMP As Double
        Dim diaX, isrX, pisrX, PTU As Double
        Dim Periodo_Aguinaldo, Periodo_Aguinaldo_PTU As Double
        Dim Periodo_Aguinaldo_PTU_TT As Double
        Dim PeriodoPTU_I31aII, Periodo_PTUII, PTU_I31aII As Double
        Dim DF_PTU As Double
        Try
            conceptos = mCONCEPTOS

            DF = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            SD30 = mTRABAJADOR.SueldoDiario * 30

            i = 0
            p = 0

            ' The baseline tax on thirty days of salary is computed once and subtracted for each
            ' of the three items. CalcISR_A is reused, so its ISPT is read right after each call
            ' before it is overwritten.
            CalcISR_PTU.CalculoReglamento113_(SD30)


            ' A captured 51B takes Cap1 directly and skips the marginal-rate computation.
            If conceptos("51B").Capturado Then
                conceptos("51B").Total = conceptos("51B").Cap1
            Else
                If conceptos("08A").Reglamento = 86 Then
                    PTU = conceptos("08A").Total
                    diaX = PTU / 365 * 30.4
                    isrX = SD30 + diaX
                    CalcISR_A.CalculoReglamento113_(isrX)
                    pisrX = CalcISR_A.ISPT - CalcISR_PTU.ISPT

                    ' Guards the rate division: a zero amount gives a zero monthly equivalent, so
                    ' its contribution is zero instead of a division by zero.
                    If diaX <> 0 Then
                        IMP = pisrX / diaX
                        p = PTU * IMP
                    Else
                        p = 0
                    End If
                Else
                    p = 0
                End If

                ' For concept 31, only the part above the EX31 total is taxed at the marginal
                ' rate.
                If conceptos("31").Reglamento = 86 Then
                    Periodo_Aguinaldo_PTU_TT = conceptos("31").Total - conceptos("EX31").Total
                    Periodo_Aguinaldo_PTU = Periodo_Aguinaldo_PTU_TT
                    diaX = Periodo_Aguinaldo_PTU / 365 * 30.4
                    isrX = SD30 + diaX
                    CalcISR_A.CalculoReglamento113_(isrX)
                    pisrX = CalcISR_A.ISPT - CalcISR_PTU.ISPT

                    If diaX <> 0 Then
                        IMP = pisrX / diaX
                        i += Periodo_Aguinaldo_PTU * IMP
                    Else
                        i += 0
                    End If
                Else
                    i += 0
                End If

                If conceptos("31A").Reglamento = 86 Then
                    Periodo_PTUII = conceptos("31A").Total
                    PTU_I31aII = Periodo_PTUII
                    diaX = PTU_I31aII / 365 * 30.4
                    isrX = SD30 + diaX
                    CalcISR_A.CalculoReglamento113_(isrX)
                    pisrX = CalcISR_A.ISPT - CalcISR_PTU.ISPT

                    If diaX <> 0 Then
                        IMP = pisrX / diaX
                        i += Periodo_PTUII * IMP
                    Else
                        i += 0
                    End If
                Else
                    i += 0
                End If

                ' The PTU part p and the 31/31A part i are summed, and a negative sum is clamped
                ' to zero. Here 51B is not added to any other concept.
                conceptos("51B").Total = i + p
                If conceptos("51B").Total < 0 Then conceptos("51B").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax and subsidy from the period's named table on PGR1, both staying zero when PGR1
    ''' is not positive. A positive net goes to 51. A negative net is prorated by DNOM over the
    ''' period days, so -150 with 15 period days and DNOM 10 becomes -100 in 51A. A net of exactly
    ''' zero leaves 51 and 51A unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim PGR1 As Double
        Dim ISPT, CREDITO As Double
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim RESULTADO As Double
        Dim periodo As CLS_PERIODO

        Dim DIAS, PORCENTAJE As Double
        Dim ISPTDIA As Double
        Dim trabajador As CLS_TRABAJADORc
        Try

            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            periodo = mPERIODO

            PGR1 = conceptos("PGR1").Total
            ISPT = 0
            CREDITO = 0
            If PGR1 > 0 Then

                ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
                CREDITO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
            End If

            conceptos("IMP1").Total = ISPT
            conceptos("CRED").Total = CREDITO


            RESULTADO = conceptos("IMP1").Total - conceptos("CRED").Total
            If RESULTADO > 0 Then
                conceptos("51").Total = RESULTADO
                conceptos("51A").Total = 0
            ElseIf RESULTADO < 0 Then
                conceptos("51").Total = 0
                RESULTADO = (RESULTADO / periodo.Dias) * conceptos("DNOM").Total
                conceptos("51A").Total = RESULTADO
            End If

            ' Captures override the computed split. A captured 51 zeroes 51A, but the 51A capture
            ' is checked afterwards, so when both are captured 51A wins and 51 is zeroed.
            If conceptos("51").Capturado Then
                conceptos("51A").Total = 0
                If Not conceptos("51").Cap1 = 0 Then
                    conceptos("51").Total = conceptos("51").Cap1
                ElseIf Not conceptos("51").Cap2 = 0 Then
                    conceptos("51").Total = conceptos("51").Cap2
                ElseIf Not conceptos("51").Cap3 = 0 Then
                    conceptos("51").Total = conceptos("51").Cap3
                End If
            End If

            If conceptos("51A").Capturado Then
                conceptos("51").Total = 0
                If Not conceptos("51A").Cap1 = 0 Then
                    conceptos("51A").Total = conceptos("51A").Cap1
                ElseIf Not conceptos("51A").Cap2 = 0 Then
                    conceptos("51A").Total = conceptos("51A").Cap2
                ElseIf Not conceptos("51A").Cap3 = 0 Then
                    conceptos("51A").Total = conceptos("51A").Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly-table tax: on the last period of the month, tax is computed on the month's
    ''' accumulated base minus tax already withheld. Otherwise, the base is projected to DIASX days
    ''' and the tax is scaled back to the period's DIAS.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTO As CLS_CONCEPTO
        Dim CUOTA_FIJA As Double
        Dim EXCEDENTE As Double
        Dim ADIC_EXC_LIMITE_INF As Double
        Dim ISPT_MES_A_CALCULAR As Double
        Dim RESULTADO As Double
        Dim ISPT_DIFERENCIA As Double
        Dim LIMITE_INTERIOR As Double
        Dim TC113 As CLS_TABLAS_IMPUESTOS
        Dim TC114 As CLS_TABLAS_IMPUESTOS
        Dim ISR114 As Double
        Dim TC115 As CLS_TABLAS_IMPUESTOS
        Dim CUOTA_FIJA114 As Double
        Dim CREDITO As Double
        Dim periodo As CLS_PERIODO

        Dim DN As Double
        Dim DIAS As Double
        Dim DIASX As Double
        Dim DF As Double
        Dim PORC As Double
        Dim PGR1Anterior As Double
        Dim PGRAnterior As Double

        Dim trabajador As CLS_TRABAJADORc

        Try
            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            periodo = mPERIODO
            manuales = mANUALES

            ' Projection length in days comes from the global parameters and is used both to
            ' project the base up and to scale the tax back down.
            DIASX = gPARAMS02.DiasProyecta
            DIAS = conceptos("DVIG").Total + conceptos("SEPD").Total + conceptos("DPEND").Total + conceptos("DVAC").Total + conceptos("DIASC").Total
            DIAS = DIAS - (conceptos("DAUS").Total + conceptos("DINCAP").Total)

            DF = manuales("DVIG").AcumuladoMensual + manuales("SEPD").AcumuladoMensual + manuales("DPEND").AcumuladoMensual + manuales("DVAC").AcumuladoMensual + manuales("DIASC").AcumuladoMensual
            DF = DF - (manuales("DAUS").AcumuladoMensual - manuales("DINCAP").AcumuladoMensual)


            DN = DIAS + DF


            ' At month end, the base is the accumulated monthly PGR1 plus this period. Otherwise
            ' it is (PGR1_anterior + current) / DIAS * DIASX; for example, (7000 + 7000) / 15 *
            ' 30.4 is about 28373.33. IIf evaluates both branches, so with DIAS 0 the Double
            ' division still runs, yielding infinity or NaN without an exception, and 0 is chosen.
            If conceptos("PGR1").Total > 0 Then
                If periodo.IsMesFin Then
                    ISPT_MES_A_CALCULAR = IIf(DIAS > 0, manuales("PGR1").AcumuladoMensual + conceptos("PGR1").Total, 0)
                Else
                    ISPT_MES_A_CALCULAR = IIf(DIAS > 0, ((trabajador.PGR1_anterior + conceptos("PGR1").Total) / DIAS) * DIASX, 0)
                End If

                ' A captured PGR1 replaces both the concept total and the tax base, and that base
                ' is used without projection.
                If Not conceptos("PGR1").Cap1 = 0 Then
                    conceptos("PGR1").Total = conceptos("PGR1").Cap1
                    ISPT_MES_A_CALCULAR = conceptos("PGR1").Total
                ElseIf Not conceptos("PGR1").Cap2 = 0 Then
                    conceptos("PGR1").Total = conceptos("PGR1").Cap2
                    ISPT_MES_A_CALCULAR = conceptos("PGR1").Total
                ElseIf Not conceptos("PGR1").Cap3 = 0 Then
                    conceptos("PGR1").Total = conceptos("PGR1").Cap3
                    ISPT_MES_A_CALCULAR = conceptos("PGR1").Total
                End If

                ' Tax brackets are looked up by the base; only the TC113 bracket (tax) and the
                ' TC115 bracket (subsidy) feed the results.
                TC113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT_MES_A_CALCULAR)
                TC114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT_MES_A_CALCULAR)
                TC115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT_MES_A_CALCULAR)

                LIMITE_INTERIOR = TC113.LimiteInferior
                CUOTA_FIJA = TC113.CuotaFija
                PORC = TC113.Excedente / 100

                ' Tax is (base - lower limit) * rate + fixed fee; for example, a base of 10000
                ' with limit 9000, rate 20 percent and fee 1000 gives 1200.
                EXCEDENTE = (ISPT_MES_A_CALCULAR - LIMITE_INTERIOR) * PORC
                ISPT_MES_A_CALCULAR = EXCEDENTE + CUOTA_FIJA

                ' At month end, tax already accumulated this month is subtracted. Otherwise the
                ' projected monthly tax is scaled to the period, for example 1200 / 30.4 * 15
                ' gives about 592.11.
                If periodo.IsMesFin Then
                    ISPT_MES_A_CALCULAR = ISPT_MES_A_CALCULAR - manuales("IMP1").AcumuladoMensual
                Else
                    ISPT_MES_A_CALCULAR = (ISPT_MES_A_CALCULAR / DIASX) * DIAS
                End If

                conceptos("IMP1").Total = ISPT_MES_A_CALCULAR

                ' Only Cap1 is honoured for IMP1 here, unlike the first-nonzero Cap1/Cap2/Cap3
                ' rule used elsewhere.
                If conceptos("IMP1").Capturado Then
                    conceptos("IMP1").Total = conceptos("IMP1").Cap1
                End If

                conceptos("SUBS").Total = 0
                ' The subsidy is the fixed fee of the TC115 bracket. At month end, the month's
                ' accumulated CRED is subtracted and the remainder prorated by DIAS over the
                ' period days; otherwise it is scaled by DIAS over DIASX.
                CUOTA_FIJA114 = TC115.CuotaFija
                If periodo.IsMesFin Then

                    CUOTA_FIJA114 = CUOTA_FIJA114 - manuales("CRED").AcumuladoMensual
                    CUOTA_FIJA114 = CUOTA_FIJA114 / periodo.Dias * DIAS
                Else


                    CUOTA_FIJA114 = (CUOTA_FIJA114 / DIASX) * DIAS
                End If
                conceptos("CRED").Total = CUOTA_FIJA114

                If conceptos("CRED").Capturado Then
                    conceptos("CRED").Total = conceptos("CRED").Cap1
                End If


            Else
                conceptos("IMP1").Total = 0
                conceptos("SUBS").Total = 0
                conceptos("CRED").Total = 0
            End If


            ' A positive tax minus subsidy goes to 51, and a negative one goes to 51A unscaled. A
            ' zero difference leaves both unchanged.
            ISPT_DIFERENCIA = conceptos("IMP1").Total - conceptos("CRED").Total
            If ISPT_DIFERENCIA > 0 Then
                conceptos("51").Total = ISPT_DIFERENCIA
                conceptos("51A").Total = 0
            ElseIf ISPT_DIFERENCIA < 0 Then
                conceptos("51").Total = 0
                conceptos("51A").Total = ISPT_DIFERENCIA
            End If

            ' A captured 51 or 51A uses Cap1 only. The 51A check runs last, so it wins when both
            ' are captured.
            If conceptos("51").Capturado Then
                conceptos("51").Total = conceptos("51").Cap1
                conceptos("51A").Total = 0
            End If

            If conceptos("51A").Capturado Then
                conceptos("51").Total = 0
                conceptos("51A").Total = conceptos("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the month assuming every remaining sequence repeats this period's PGR1. Tax and
    ''' subsidy are computed on that monthly base, net of amounts already accumulated, and then
    ''' spread evenly over the remaining sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim conceptos As CLS_COLLECTION_CONCEPTOS

        Dim CUOTA_FIJA As Double
        Dim EXCEDENTE As Double
        Dim ADIC_EXC_LIMITE_INF As Double
        Dim ISPT_MES_A_CALCULAR As Double
        Dim RESULTADO As Double
        Dim ISPT_DIFERENCIA As Double
        Dim LIMITE_INTERIOR As Double
        Dim TC113 As CLS_TABLAS_IMPUESTOS
        Dim TC114 As CLS_TABLAS_IMPUESTOS
        Dim ISR114 As Double
        Dim TC115 As CLS_TABLAS_IMPUESTOS
        Dim CUOTA_FIJA114 As Double
        Dim CREDITO As Double
        Dim periodo As CLS_PERIODO

        Dim Dias As Integer
        Dim PORC As Double
        Dim PGR1Anterior As Double
        Dim PGRAnterior As Double
        Dim trabajador As CLS_TRABAJADORc
        Try
            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            periodo = mPERIODO
            manuales = mANUALES

            ' Remaining sequences including the current one, for example 4 in the month with the
            ' current one being 3 gives 2. The floor of 1 keeps the later divisions from hitting
            ' zero or going negative.
            Dias = periodo.SecuenciasMes - periodo.SecuenciaActual + 1

            If Dias <= 0 Then Dias = 1

            If conceptos("PGR1").Capturado Then
                conceptos("PGR1").Total = conceptos("PGR1").Cap1
                ISPT_MES_A_CALCULAR = conceptos("PGR1").Total
            Else
                ' Projected monthly base is current PGR1 times remaining sequences plus what has
                ' accumulated, so 5000 * 2 + 10000 gives 20000. A captured Cap1 is instead taken
                ' as the whole monthly base.
                ISPT_MES_A_CALCULAR = conceptos("PGR1").Total * Dias + manuales("PGR1").AcumuladoMensual
            End If

            If conceptos("PGR1").Total > 0 Then
                TC113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT_MES_A_CALCULAR)
                TC114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT_MES_A_CALCULAR)
                TC115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT_MES_A_CALCULAR)

                ' A captured IMP1 skips the bracket computation but is still divided by the
                ' remaining sequences below, so it acts as the amount for the rest of the month.
                If conceptos("IMP1").Capturado Then
                    conceptos("IMP1").Total = conceptos("IMP1").Cap1
                Else

                    LIMITE_INTERIOR = TC113.LimiteInferior
                    CUOTA_FIJA = TC113.CuotaFija
                    PORC = TC113.Excedente / 100

                    EXCEDENTE = (ISPT_MES_A_CALCULAR - LIMITE_INTERIOR) * PORC
                    ISPT_MES_A_CALCULAR = EXCEDENTE + CUOTA_FIJA

                    conceptos("IMP1").Total = ISPT_MES_A_CALCULAR - manuales("IMP1").AcumuladoMensual

                End If

                If conceptos("CRED").Capturado Then
                    conceptos("CRED").Total = conceptos("CRED").Cap1
                Else
                    CUOTA_FIJA114 = TC115.CuotaFija
                    conceptos("CRED").Total = CUOTA_FIJA114 - manuales("CRED").AcumuladoMensual
                End If

                ' Splitting evenly gives each remaining sequence the same share; for example, 600
                ' of remaining tax over 2 sequences gives 300 now.
                conceptos("IMP1").Total = conceptos("IMP1").Total / Dias
                conceptos("CRED").Total = conceptos("CRED").Total / Dias
            Else
                conceptos("IMP1").Total = 0
                conceptos("CRED").Total = 0
                conceptos("SUBS").Total = 0
            End If

            ISPT_DIFERENCIA = conceptos("IMP1").Total - conceptos("CRED").Total

            If ISPT_DIFERENCIA > 0 Then
                conceptos("51").Total = ISPT_DIFERENCIA
                conceptos("51A").Total = 0
            ElseIf ISPT_DIFERENCIA < 0 Then
                conceptos("51").Total = 0
                conceptos("51A").Total = ISPT_DIFERENCIA
            End If

            ' Captures use the first nonzero of Cap1 to Cap3. 51A is processed after 51, so if
            ' both are captured, 51A is kept and 51 is zeroed.
            If conceptos("51").Capturado Then
                If Not conceptos("51").Cap1 = 0 Then
                    conceptos("51").Total = conceptos("51").Cap1
                ElseIf Not conceptos("51").Cap2 = 0 Then
                    conceptos("51").Total = conceptos("51").Cap2
                ElseIf Not conceptos("51").Cap3 = 0 Then
                    conceptos("51").Total = conceptos("51").Cap3
                End If
                conceptos("51A").Total = 0
            End If

            If conceptos("51A").Capturado Then
                If Not conceptos("51A").Cap1 = 0 Then
                    conceptos("51A").Total = conceptos("51A").Cap1
                ElseIf Not conceptos("51A").Cap2 = 0 Then
                    conceptos("51A").Total = conceptos("51A").Cap2
                ElseIf Not conceptos("51A").Cap3 = 0 Then
                    conceptos("51A").Total = conceptos("51A").Cap3
                End If
                conceptos("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
