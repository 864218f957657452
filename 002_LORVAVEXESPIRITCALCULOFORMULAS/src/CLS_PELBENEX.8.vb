' Holds payroll concept formulas that read and write entries of a concept collection keyed by
' short codes, where each entry carries a computed Total, up to three captured values Cap1 to Cap3
' and a Capturado flag that lets captured values replace computed ones. The simple methods copy a
' captured amount into a concept and push it into aggregate concepts such as PGR1 or NOGR. The
' larger methods compute a tax from bracket tables on a taxable base built from PGR1, subtract a
' credit, and split the net into concept 51 when positive or 51A when negative. Every method
' catches its own exceptions and shows them in a message box rather than rethrowing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports LORVAVEX.MINETRA.UTILERIAS

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the 50B amount, adds it to the PGR1 aggregate and marks all of it as taxable. Because
    ''' PGR1 is added to rather than assigned, any method that reads PGR1, such as the tax routines
    ''' below, sees the 50B amount only if this runs first, and running this twice adds the amount
    ''' twice.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                mSALDOS As CLS_SALDOS_COLLECTION,
                                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                ' A captured entry overrides the Total with Cap1; when not captured, the existing
                ' Total is kept as it stands.
                If .Item("50B").Capturado Then .Item("50B").Total = .Item("50B").Cap1
                .Item("PGR1").Total += .Item("50B").Total
                .Item("50B").Exento = 0
                ' With Exento forced to zero, Gravado equals Total; for example a captured 500
                ' gives Exento 0 and Gravado 500, and PGR1 grows by 500.
                .Item("50B").Gravado = .Item("50B").Total - .Item("50B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the 56B amount and copies it into NOGR, treating none of it as exempt or taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1
                ' NOGR is assigned, not accumulated, so whatever NOGR held before this call is
                ' replaced by the 56B total.
                .Item("NOGR").Total = .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only applies a captured Cap1 to 890Z; when 890Z is not captured its Total is left untouched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only applies a captured Cap1 to 590Z; when 590Z is not captured its Total is left untouched.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes 51B as the extra tax caused by the taxable part of concepts 31 and 31A when their
    ''' Reglamento is 86, by comparing the tax on a monthly salary alone with the tax on salary plus
    ''' a monthly share of each concept.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim tblReq_112 As New CLS_IMPUESTOS
        Dim tblReq_113 As New CLS_IMPUESTOS
        Dim tblRembx As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                Dim cctoPTU As Double
                Dim valcpoPTU As Double
                Dim cctoPTU_Dia As Double
                ' The month length comes from the period's start date, so a period starting in
                ' February uses 28 or 29 days; SD is the daily salary times that count, e.g. 200
                ' times 30 gives 6000.
                Dim dias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim SD As Double = mTRABAJADOR.SueldoDiario * dias
                Dim Impuesto_Reg112 As Double
                Dim Impuesto_Reg113 As Double
                Dim ImpuestoAcordeReglamento113 As Double
                Dim NvoValorGravadoPeriodo As Double
                Dim ISPTDia As Double
                Dim ISPT_Final As Double = 0

                ' Baseline tax on salary alone; its ISPT is subtracted from each combined result
                ' below so only the increment caused by the extra concept remains.
                tblReq_112.CalculoReglamento113SinSubsEmp_(SD)

                ' A captured 51B takes Cap1 and skips the whole calculation.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    If .Item("31").Reglamento = 86 Then
                        ' Only the non-exempt part of 31 is used: Total of 31 minus Total of EX31,
                        ' e.g. 10000 minus 2000 gives 8000.
                        cctoPTU = .Item("31").Total - .Item("EX31").Total
                        ' Turns the annual amount into a monthly share: 8000 / 365 * 30.4 is about
                        ' 666.30, so valcpoPTU becomes 6000 + 666.30 = 6666.30.
                        cctoPTU_Dia = cctoPTU / 365 * 30.4
                        valcpoPTU = SD + cctoPTU_Dia

                        tblReq_113.CalculoReglamento113SinSubsEmp_(valcpoPTU)
                        ' The extra tax caused by adding the monthly share to the salary.
                        ImpuestoAcordeReglamento113 = tblReq_113.ISPT - tblReq_112.ISPT

                        ' The extra tax divided by the monthly share gives a rate, which is
                        ' applied to the whole amount; a zero share would divide by zero, so it
                        ' adds nothing instead.
                        If Not cctoPTU_Dia = 0 Then
                            ISPTDia = ImpuestoAcordeReglamento113 / cctoPTU_Dia
                            ISPT_Final += cctoPTU * ISPTDia
                        Else
                            ISPT_Final += 0
                        End If
                    Else
                        ISPT_Final += 0
                    End If

                    ' Same steps for 31A, but its whole Total is used with no exempt part
                    ' subtracted; tblReq_113 is reused, so its ISPT is read right after the new
                    ' call.
                    If .Item("31A").Reglamento = 86 Then
                        cctoPTU = .Item("31A").Total
                        cctoPTU_Dia = cctoPTU / 365 * 30.4
                        valcpoPTU = SD + cctoPTU_Dia

                        tblReq_113.CalculoReglamento113SinSubsEmp_(valcpoPTU)
                        ImpuestoAcordeReglamento113 = tblReq_113.ISPT - tblReq_112.ISPT

                        If Not cctoPTU_Dia = 0 Then
                            ISPTDia = ImpuestoAcordeReglamento113 / cctoPTU_Dia
                            ISPT_Final += cctoPTU * ISPTDia
                        Else
                            ISPT_Final += 0
                        End If
                    Else
                        ISPT_Final += 0
                    End If

                    ' The results for 31 and 31A are summed; if neither has Reglamento 86, 51B
                    ' becomes zero.
                    .Item("51B").Total = ISPT_Final
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Delegates the whole calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla with the same
    ''' worker, period and concepts.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes the period tax: builds a taxable base (actual month total at month end or when days
    ''' exceed the maximum, otherwise a projection of this period), applies the 113 table, subtracts
    ''' the 115 credit, then splits the net into 51 or 51A and applies captured overrides.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            With mANUALES
            End With
            Dim Limiteinferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim ISR_Excedente As Double
            Dim RESULTADO As Double
            Dim RESULTADO_CRED As Double

            Dim SubCPO113 As Double
            Dim SubCPO114 As Double
            Dim SubCPO115 As Double


            Dim ISRFijo As Double
            Dim ISRFijo_dias As Double
            Dim SDFijo_dias As Double

            Dim ValorGravadoPeriodo As Double
            Dim DiasProyectados As Double = gPARAMS02.DiasProyecta
            Dim SemanaCorrespondeQuincena As Integer = mPERIODO.Dias
            Dim DiasMaximosPermitidos As Integer
            Dim DiasLaborados As Double
            Dim AcumuladoDiasLaborados As Double
            Dim DiasLaboradosPeriodo As Double
            Dim ISR As Double
            Dim CREDITO_SALARIO As Double

            ' The maximum days for the month depend on the first letter of Categoria: "S" gives 7
            ' per sequence, anything else 15; for example 4 sequences of a weekly payroll give 28.
            DiasMaximosPermitidos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7 * mPERIODO.SecuenciasMes, 15 * mPERIODO.SecuenciasMes)

            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                SemanaCorrespondeQuincena = SemanaCorrespondeQuincena + 1
            End If

            ' Days of this period are the sum of the day concepts minus absences (DAUS) and
            ' incapacity (DINCAP).
            DiasLaboradosPeriodo = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DIASX").Total)
            DiasLaboradosPeriodo -= mCONCEPTOS.Item("DAUS").Total
            DiasLaboradosPeriodo -= mCONCEPTOS.Item("DINCAP").Total

            ' The same day sum taken from the monthly accumulations of earlier periods.
            AcumuladoDiasLaborados = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DFXV").AcumuladoMensual + mANUALES.Item("DIASX").AcumuladoMensual)
            AcumuladoDiasLaborados -= mANUALES.Item("DAUS").AcumuladoMensual
            AcumuladoDiasLaborados -= mANUALES.Item("DINCAP").AcumuladoMensual

            DiasLaborados = DiasLaboradosPeriodo + AcumuladoDiasLaborados
            If DiasLaborados > DiasMaximosPermitidos Then DiasLaborados = DiasMaximosPermitidos

            ' Results are cleared first so that when the base is zero or the net is exactly zero,
            ' no value from an earlier run remains in these concepts.
            mCONCEPTOS.Item("IMP1").Total = 0
            mCONCEPTOS.Item("SUBS").Total = 0
            mCONCEPTOS.Item("CRED").Total = 0
            mCONCEPTOS.Item("51").Total = 0
            mCONCEPTOS.Item("51A").Total = 0

            ' Tax is calculated only when there is positive taxable income and at least one day in
            ' the period; otherwise all results stay at zero.
            If mCONCEPTOS.Item("PGR1").Total > 0 And DiasLaboradosPeriodo > 0 Then

                ' At month end the base is the real month total: accumulated plus current PGR1 and
                ' PSGR.
                If mPERIODO.IsMesFin Then
                    ValorGravadoPeriodo = IIf(DiasLaboradosPeriodo > 0, mANUALES.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual, 0)

                Else
                    ' Once the month's days exceed the maximum, the real month total is used as at
                    ' month end.
                    If DiasLaboradosPeriodo + AcumuladoDiasLaborados > DiasMaximosPermitidos Then

                        ValorGravadoPeriodo = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual
                    Else
                        ' Otherwise the period's income is projected to a month: (PGR1 + PSGR) /
                        ' days * DiasProyectados, e.g. 1400 / 7 * 30.4 = 6080.
                        ValorGravadoPeriodo = IIf(DiasLaboradosPeriodo > 0, ((mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("PSGR").Total) / DiasLaboradosPeriodo) * DiasProyectados, 0)
                    End If
                End If

                ' The first non-zero captured value among Cap1, Cap2 and Cap3 replaces both PGR1
                ' and the base, skipping the projection.
                If Not mCONCEPTOS.Item("PGR1").Cap1 = 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                    ValorGravadoPeriodo = mCONCEPTOS.Item("PGR1").Total
                ElseIf Not mCONCEPTOS.Item("PGR1").Cap2 = 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                    ValorGravadoPeriodo = mCONCEPTOS.Item("PGR1").Total
                ElseIf Not mCONCEPTOS.Item("PGR1").Cap3 = 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                    ValorGravadoPeriodo = mCONCEPTOS.Item("PGR1").Total
                End If

                'Tablas Art. 113
                Dim tblImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ValorGravadoPeriodo)
                Dim tblImpuestos_113sinSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ValorGravadoPeriodo)
                Dim tblImpuestos_Cred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ValorGravadoPeriodo)
                ' Bracket formula: tax = (base - LimiteInferior) * Excedente / 100 + CuotaFija,
                ' using the bracket returned for the base.
                Limiteinferior = tblImpuestos.LimiteInferior
                CuotaFija = tblImpuestos.CuotaFija
                Excedente = tblImpuestos.Excedente / 100
                ISR_Excedente = (ValorGravadoPeriodo - Limiteinferior) * Excedente
                RESULTADO = ISR_Excedente + CuotaFija
                SubCPO113 = RESULTADO
                ' Resta de ISR Ant - Actual por semana 
                If mPERIODO.IsMesFin Then
                    RESULTADO = RESULTADO - mANUALES.Item("IMP1").AcumuladoMensual
                Else

                    If DiasLaboradosPeriodo + AcumuladoDiasLaborados > DiasMaximosPermitidos Then
                        RESULTADO = RESULTADO - mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        RESULTADO = (RESULTADO / DiasProyectados) * DiasLaboradosPeriodo
                    End If
                End If
                mCONCEPTOS.Item("IMP1").Total = RESULTADO
                ' A captured IMP1 replaces the computed tax with Cap1.
                If mCONCEPTOS.Item("IMP1").Capturado Then mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                mCONCEPTOS.Item("SUBS").Total = 0

                ' The credit is the fixed amount of the 115 bracket for the same base and is
                ' adjusted with the same month-end, over-maximum or prorating rules as the tax.
                CuotaFija = tblImpuestos_Cred.CuotaFija
                SubCPO115 = CuotaFija
                If mPERIODO.IsMesFin Then
                    CuotaFija = CuotaFija - mANUALES.Item("CRED").AcumuladoMensual
                Else

                    If DiasLaboradosPeriodo + AcumuladoDiasLaborados > DiasMaximosPermitidos Then
                        CuotaFija = CuotaFija - mANUALES.Item("CRED").AcumuladoMensual
                    Else
                        CuotaFija = (CuotaFija / DiasProyectados) * DiasLaboradosPeriodo
                    End If
                End If
                mCONCEPTOS.Item("CRED").Total = CuotaFija
                If mCONCEPTOS.Item("CRED").Capturado Then
                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                End If
            Else
                mCONCEPTOS.Item("IMP1").Total = 0
                mCONCEPTOS.Item("SUBS").Total = 0
                mCONCEPTOS.Item("CRED").Total = 0

            End If

            'Credito
            ISR = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

            ' A positive net goes to 51 and a negative one to 51A, which keeps the negative sign;
            ' a net of exactly zero leaves both at the zero set above.
            If ISR > 0 Then
                mCONCEPTOS.Item("51").Total = ISR
                mCONCEPTOS.Item("51A").Total = 0
            ElseIf ISR < 0 Then
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = ISR
            End If

            ' Month-end adjustment when there are perceptions: the day count used here sums DVIG,
            ' SEPD, DPEND and DVAC for the period and month, minus absences and the absolute value
            ' of incapacity.
            If mPERIODO.IsMesFin And CDbl(mCONCEPTOS.Item("PERC").Total) > 0 Then
                Dim DiasMensualesLaborados As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DiasTotales As Double = 0
                DiasTotales += mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total
                DiasTotales -= mCONCEPTOS.Item("DAUS").Total + IIf(mCONCEPTOS.Item("DINCAP").Total < 0, mCONCEPTOS.Item("DINCAP").Total * -1, mCONCEPTOS.Item("DINCAP").Total)
                DiasTotales += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                DiasTotales -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)

                ' When the worker allows refunds and the tax is negative, 800 takes the positive
                ' tax and 51A becomes the credit prorated to days worked, e.g. CRED 300 in a
                ' 30-day month with 15 days gives 51A = -150.
                If mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                    mCONCEPTOS.Item("800").Total = mCONCEPTOS.Item("IMP1").Total * -1
                    mCONCEPTOS.Item("51").Total = 0
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("CRED").Total / DiasMensualesLaborados * DiasTotales * -1
                    If mCONCEPTOS.Item("PERC").Total <= 0 Then
                        mCONCEPTOS.Item("IMP1").Total = 0
                        mCONCEPTOS.Item("CRED").Total = 0
                        mCONCEPTOS.Item("800").Total = 0
                    End If
                ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                    mCONCEPTOS.Item("IMP1").Total = 0
                    mCONCEPTOS.Item("CRED").Total = 0
                    mCONCEPTOS.Item("51").Total = 0
                    mCONCEPTOS.Item("51A").Total = 0
                End If
            End If

            ' A captured 51 clears 51A and takes the first non-zero of Cap1 to Cap3; if all three
            ' are zero, the computed 51 stays.
            If mCONCEPTOS.Item("51").Capturado Then
                mCONCEPTOS.Item("51A").Total = 0
                If Not mCONCEPTOS.Item("51").Cap1 = 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                ElseIf Not mCONCEPTOS.Item("51").Cap2 = 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                ElseIf Not mCONCEPTOS.Item("51").Cap3 = 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                End If
            End If

            ' This runs after the 51 block, so if both 51 and 51A are captured, 51 ends up at zero
            ' and 51A holds its captured value.
            If mCONCEPTOS.Item("51A").Capturado Then
                mCONCEPTOS.Item("51").Total = 0
                If Not mCONCEPTOS.Item("51A").Cap1 = 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                ElseIf Not mCONCEPTOS.Item("51A").Cap2 = 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                ElseIf Not mCONCEPTOS.Item("51A").Cap3 = 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The error is shown with the worker's key and swallowed, so concepts keep whatever
            ' values were set before the failure.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax on a projected month: current plus accumulated PGR1 plus salary for the
    ''' days still to be paid this month, subtracts tax and credit already accumulated, then splits
    ''' the net into 51 or 51A, prorating by days at month end.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            With mANUALES
            End With

            Dim SemanasRestantesMes As Integer
            Dim DiasLaborados As Integer

            ' Sequences left in the month including the current one, e.g. 4 - 2 + 1 = 3; a zero or
            ' negative count is raised to 1.
            SemanasRestantesMes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

            ' Day sums are stored as Integer, so fractional day values are rounded here.
            Dim DiasLabP As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DVAC").Total
            Dim DiasLaboradosMax As Integer = DiasLabP + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
            If Not SemanasRestantesMes > 0 Then SemanasRestantesMes = 1
            ' For payroll types other than "6" a period counts as 7 days when Categoria is exactly
            ' "SEMANAL" and 15 otherwise; type "6" uses the days actually reported.
            If Not mPERIODO.TipoNomina.ToString.Trim = "6" Then
                DiasLaborados = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
            Else
                DiasLaborados = DiasLabP
            End If

            ' Days still to pay after this period: zero at month end, else remaining sequences
            ' times period days minus the current period, e.g. 3 * 7 - 7 = 14.
            Dim DiasLaboradosFinPeriodo As Integer = IIf(mPERIODO.IsMesFin, 0, SemanasRestantesMes * DiasLaborados)
            If DiasLaboradosFinPeriodo > 0 Then DiasLaboradosFinPeriodo -= DiasLaborados


            ' Days in a full month of sequences, e.g. 4 * 7 = 28.
            Dim SecuenciasMens As Integer = mPERIODO.SecuenciasMes * IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)

            Dim ValorGravadoPeriodo As Double
            Dim Limiteinferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim ISR_Excedente As Double
            Dim RESULTADO As Double
            Dim RESULTADO_CRED As Double
            Dim ISR_MES_ANT_IMP1 As Double
            Dim ISR_MES_ANT_SUBS As Double
            Dim ISR_MES_ANT_CRED As Double


            ' A captured PGR1 uses Cap1 as the whole base; otherwise the base adds the salary for
            ' the remaining days, e.g. 1400 + 1400 + 200 * 14 = 5600.
            If mCONCEPTOS.Item("PGR1").Capturado Then
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                ValorGravadoPeriodo = mCONCEPTOS.Item("PGR1").Total
            Else
                ValorGravadoPeriodo = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * DiasLaboradosFinPeriodo)
            End If
            ' The guard reads the current PGR1 Total, not the projected base, so a period with no
            ' taxable income of its own gets zero tax and credit.
            If mCONCEPTOS.Item("PGR1").Total > 0 Then
                Dim tblImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ValorGravadoPeriodo)
                Dim tblImpuestos_113sin As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ValorGravadoPeriodo)
                Dim tblImpuestos_Cred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ValorGravadoPeriodo)

                If mCONCEPTOS.Item("IMP1").Capturado Then
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                Else
                    Limiteinferior = tblImpuestos.LimiteInferior
                    CuotaFija = tblImpuestos.CuotaFija
                    Excedente = tblImpuestos.Excedente / 100
                    ISR_Excedente = (ValorGravadoPeriodo - Limiteinferior) * Excedente
                    RESULTADO = ISR_Excedente + CuotaFija
                    ' The tax on the projected month minus the tax already charged this month
                    ' gives this period's share.
                    mCONCEPTOS.Item("IMP1").Total = RESULTADO - mANUALES.Item("IMP1").AcumuladoMensual
                End If

                If mCONCEPTOS.Item("CRED").Capturado Then
                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                Else
                    CuotaFija = tblImpuestos_Cred.CuotaFija
                    ' The credit is likewise the 115 bracket amount minus the credit already
                    ' applied this month.
                    mCONCEPTOS.Item("CRED").Total = CuotaFija - mANUALES.Item("CRED").AcumuladoMensual
                End If

            Else
                mCONCEPTOS.Item("IMP1").Total = 0
                mCONCEPTOS.Item("CRED").Total = 0
                mCONCEPTOS.Item("SUBS").Total = 0
            End If

            '(ISR Gravado)
            Dim ISR As Double = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

            ' Before month end, 51 is the net minus accumulated 51A; at month end that amount is
            ' scaled by days worked over month days, e.g. 280 / 28 * (28 - 2) = 260.
            If ISR > 0 Then
                If Not mPERIODO.IsMesFin Then
                    mCONCEPTOS.Item("51").Total = ISR - mANUALES.Item("51A").AcumuladoMensual
                Else
                    mCONCEPTOS.Item("51").Total = (ISR - mANUALES.Item("51A").AcumuladoMensual) / SecuenciasMens * (DiasLaboradosMax - mCONCEPTOS.Item("DAUS").Total)
                End If
                mCONCEPTOS.Item("51A").Total = 0
            ElseIf ISR < 0 Then

                ' Negative nets are kept whole for most payroll types; type "6" prorates by days
                ' present, falling back to the full net when no days are reported, and month end
                ' scales by the month days as above.
                If Not mPERIODO.IsMesFin Then
                    If Not mPERIODO.TipoNomina.ToString.Trim = "6" Then
                        mCONCEPTOS.Item("51A").Total = ISR
                    Else
                        mCONCEPTOS.Item("51A").Total = If(DiasLabP <> 0, ISR / DiasLabP * (DiasLabP - mCONCEPTOS.Item("DAUS").Total), ISR)
                    End If
                Else
                    mCONCEPTOS.Item("51A").Total = ISR / SecuenciasMens * (DiasLaboradosMax - mCONCEPTOS.Item("DAUS").Total)
                End If
                mCONCEPTOS.Item("51").Total = 0
            End If

            ' Captured 51 or 51A override the computed value with their first non-zero Cap and
            ' clear the other concept; the 51A block runs last, so it wins when both are captured.
            If mCONCEPTOS.Item("51").Capturado Then
                If Not mCONCEPTOS.Item("51").Cap1 = 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                ElseIf Not mCONCEPTOS.Item("51").Cap2 = 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                ElseIf Not mCONCEPTOS.Item("51").Cap3 = 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                End If
                mCONCEPTOS.Item("51A").Total = 0
            End If

            If mCONCEPTOS.Item("51A").Capturado Then
                If Not mCONCEPTOS.Item("51A").Cap1 = 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                ElseIf Not mCONCEPTOS.Item("51A").Cap2 = 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                ElseIf Not mCONCEPTOS.Item("51A").Cap3 = 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                End If
                mCONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing the Operacion string
    ''' through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc,
                                                      mPERIODO As CLS_PERIODO,
                                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)

        Try

            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax for the period alone: projects the period's PGR1 to DiasProyectados days,
    ''' applies the 113 table and 115 credit, prorates both back to the period's days, and splits
    ''' the net into 51 or 51A with captured overrides.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            With mANUALES
            End With

            Dim Limiteinferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim ISR_Excedente As Double
            Dim RESULTADO As Double
            Dim ISR As Double
            Dim RESULTADO_CRED As Double

            Dim ValorGravadoPeriodo As Double
            Dim DiasProyectados As Double = gPARAMS02.DiasProyecta
            Dim DiasMaximosPermitidos As Integer
            Dim DiasLaborados As Double
            Dim AcumuladoDiasLaborados As Double
            Dim DiasLaboradosPeriodo As Double


            ' This day count leaves out DIASX and incapacity, unlike d_51_ISPT_, and only
            ' subtracts absences.
            DiasLaboradosPeriodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total
            DiasLaboradosPeriodo -= mCONCEPTOS.Item("DAUS").Total
            If mCONCEPTOS.Item("PGR1").Total > 0 Then
                ' Only the current PGR1 is projected, with no PSGR and no accumulated amounts,
                ' e.g. 1500 / 15 * 30.4 = 3040; zero or negative days give a base of zero.
                ValorGravadoPeriodo = IIf(DiasLaboradosPeriodo > 0, (mCONCEPTOS.Item("PGR1").Total / DiasLaboradosPeriodo) * DiasProyectados, 0)

                If Not mCONCEPTOS.Item("PGR1").Cap1 = 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                    ValorGravadoPeriodo = mCONCEPTOS.Item("PGR1").Total
                ElseIf Not mCONCEPTOS.Item("PGR1").Cap2 = 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                    ValorGravadoPeriodo = mCONCEPTOS.Item("PGR1").Total
                ElseIf Not mCONCEPTOS.Item("PGR1").Cap3 = 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                    ValorGravadoPeriodo = mCONCEPTOS.Item("PGR1").Total
                End If

                'Tablas Art. 113
                Dim tblImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ValorGravadoPeriodo)
                Dim tblImpuestos_113sin As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ValorGravadoPeriodo)
                Dim tblImpuestos_Cred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ValorGravadoPeriodo)
                Limiteinferior = tblImpuestos.LimiteInferior
                CuotaFija = tblImpuestos.CuotaFija
                Excedente = tblImpuestos.Excedente / 100
                ISR_Excedente = (ValorGravadoPeriodo - Limiteinferior) * Excedente
                RESULTADO = ISR_Excedente + CuotaFija
                ' The monthly tax is always prorated back to the period's days, e.g. tax / 30.4 *
                ' 15, with no subtraction of accumulated tax.
                RESULTADO = RESULTADO / DiasProyectados * DiasLaboradosPeriodo

                mCONCEPTOS.Item("IMP1").Total = RESULTADO
                ' A captured IMP1 takes the first non-zero of Cap1 to Cap3; if all are zero the
                ' computed tax stays.
                If mCONCEPTOS.Item("IMP1").Capturado Then
                    If Not mCONCEPTOS.Item("IMP1").Cap1 = 0 Then
                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                    ElseIf Not mCONCEPTOS.Item("IMP1").Cap2 = 0 Then
                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap2
                    ElseIf Not mCONCEPTOS.Item("IMP1").Cap3 = 0 Then
                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap3
                    End If
                End If

                mCONCEPTOS.Item("SUBS").Total = 0

                CuotaFija = tblImpuestos_Cred.CuotaFija
                CuotaFija = CuotaFija / DiasProyectados * DiasLaboradosPeriodo
                mCONCEPTOS.Item("CRED").Total = CuotaFija
                ' Unlike IMP1, any non-zero Cap on CRED replaces the credit whether or not CRED is
                ' flagged as captured.
                If Not mCONCEPTOS.Item("CRED").Cap1 = 0 Then
                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                ElseIf Not mCONCEPTOS.Item("CRED").Cap2 = 0 Then
                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap2
                ElseIf Not mCONCEPTOS.Item("CRED").Cap3 = 0 Then
                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap3
                End If
            Else
                mCONCEPTOS.Item("IMP1").Total = 0
                mCONCEPTOS.Item("SUBS").Total = 0
                mCONCEPTOS.Item("CRED").Total = 0
            End If


            'Credito
            ISR = mCONCEPTOS.Item("IMP1").Total - (mCONCEPTOS.Item("SUBS").Total + mCONCEPTOS.Item("CRED").Total)

            ' SUBS is always zero here, so the net is tax minus credit; 51 and 51A are not cleared
            ' beforehand, so a net of exactly zero leaves both with their previous totals.
            If ISR > 0 Then
                mCONCEPTOS.Item("51").Total = ISR
                mCONCEPTOS.Item("51A").Total = 0
            ElseIf ISR < 0 Then
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = ISR
            End If

            ' A captured 51 clears 51A and takes the first non-zero Cap; if all Caps are zero the
            ' computed 51 remains.
            If mCONCEPTOS.Item("51").Capturado Then
                mCONCEPTOS.Item("51A").Total = 0
                If Not mCONCEPTOS.Item("51").Cap1 = 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                ElseIf Not mCONCEPTOS.Item("51").Cap2 = 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                ElseIf Not mCONCEPTOS.Item("51").Cap3 = 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                End If
            End If

            ' Runs after the 51 block, so a captured 51A clears 51 even when 51 was also captured.
            If mCONCEPTOS.Item("51A").Capturado Then
                mCONCEPTOS.Item("51").Total = 0
                If Not mCONCEPTOS.Item("51A").Cap1 = 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                ElseIf Not mCONCEPTOS.Item("51A").Cap2 = 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                ElseIf Not mCONCEPTOS.Item("51A").Cap3 = 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The error is shown with the worker's key and swallowed, so any concept totals set
            ' before the failure remain.
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
