' Computes individual payroll concepts for one worker and period by reading and writing entries of
' a concept collection keyed by code strings such as "45A", "PGR1", "IMP1" and "51". Perception
' routines set a total and its taxable/exempt split, and p_50 and p_56B also add their totals into
' PGR1, which the tax routines read as taxable income, so those amounts count toward tax only if
' they run before the tax routines. The tax routines look up monthly brackets in
' CLS_TABLAS_IMPUESTOS, subtract what was already charged this month (AcumuladoMensual of the
' second collection), and put the net into 51 when positive or 51A when negative. Global
' parameters in gPARAMS02 choose rates and modes, and captured values (Capturado, Cap1 to Cap3)
' override computed ones. Each routine catches its own exceptions and shows them in a message box,
' leaving any totals already written in place; results live only in the collections, since the
' functions return nothing of their own.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports NOMINA_LORVAVEX.LORVAVEX.DATOS.ZALVINIX
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.ReadWriteMemoryIni

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_TRABAJADOR

Imports NOMINA_LORVAVEX.LORVAVEX.DATOS.RESULTADO

Partial Public Class CLS_IXNOMEX_CV
    Implements I_FORMULARIO

#Region "PROCEDIMIENTOS DE CALCULO"

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Sets the 45A amount from the days counted in the period. Total is cleared first, so a worker
    ''' matching none of the branches below ends with 0. Captured amounts are prorated according to
    ''' company, branch and category; uncaptured ones are computed only for company 006 with
    ''' category C. Exento is forced to 0 at the end, so the whole amount is taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Equivalencia en Pesos de Vales de Despensa
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR = mTRABAJADOR
                Dim oMANUALES = mANUALES
                Dim oPERIODO = mPERIODO
                .Item("45A").Total = 0
                oTRABAJADOR.LoadKardexBasico()

                Dim TotDiasVigente As Double, TotDiasVigentePREV As Double, TotDiasVigTotal As Double
                Dim DiasFebrero As Double

                ' DiasFebrero holds the day count of the month containing FechaInicial (31 for a
                ' period starting in March, 28 or 29 in February) and is the proration divisor for
                ' categories other than C.
                DiasFebrero = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))

                ' Days counted for this period, built over three lines: e.g. DVIG 15 with DAUS 2
                ' and DIASO 1 gives 14; the same formula over AcumuladoMensual below gives the
                ' days already paid this month.
                TotDiasVigente = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                TotDiasVigente = TotDiasVigente - .Item("DAUS").Total
                TotDiasVigente = TotDiasVigente + .Item("DIASO").Total

                TotDiasVigentePREV = oMANUALES.Item("DVIG").AcumuladoMensual + oMANUALES.Item("DVAC").AcumuladoMensual + oMANUALES.Item("SEPD").AcumuladoMensual + oMANUALES.Item("DPEND").AcumuladoMensual
                TotDiasVigentePREV = TotDiasVigentePREV - oMANUALES.Item("DAUS").AcumuladoMensual
                TotDiasVigentePREV = TotDiasVigentePREV + oMANUALES.Item("DIASO").AcumuladoMensual

                TotDiasVigTotal = TotDiasVigente + TotDiasVigentePREV

                ' The daily reference is UMA_Diario when 45A's AplicaUma is "SI" and
                ' SalarioMinimoDf for any other value.
                Dim VR_UMA_Dia As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim MontoTopeExento As Double = VR_UMA_Dia * TotDiasVigente

                ' Captured branch: Cap1 is a monthly amount prorated to TotDiasVigente, divided by
                ' 30 for category C and by the month's day count otherwise. Example: Cap1 600 with
                ' 15 days gives 300 for category C, and 600 / 31 * 15 ≈ 290.32 in a 31-day month
                ' for other categories. The blocks are independent If statements; a worker who
                ' fits none keeps Total 0, and for company 006 only category S is prorated.
                If .Item("45A").Capturado Then
                    'soporte
                    If (oTRABAJADOR.ClaveCompania.Trim = "001" Or oTRABAJADOR.ClaveCompania.Trim = "004") Then
                        If oTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * TotDiasVigente
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasFebrero) * TotDiasVigente
                        End If
                    End If
                    'ALMACEN 005-005 y 005-012
                    If (oTRABAJADOR.ClaveCompania.Trim = "005" And oTRABAJADOR.ClaveSucursal.Trim = "005") Then
                        If oTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * TotDiasVigente
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasFebrero) * TotDiasVigente
                        End If
                    End If
                    If (oTRABAJADOR.ClaveCompania.Trim = "005" And oTRABAJADOR.ClaveSucursal.Trim = "012") Then
                        If oTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * TotDiasVigente
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasFebrero) * TotDiasVigente
                        End If
                    End If
                    'distribuidora 002-003
                    If (oTRABAJADOR.ClaveCompania.Trim = "002" Or oTRABAJADOR.ClaveCompania.Trim = "003") Then
                        If oTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * TotDiasVigente
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasFebrero) * TotDiasVigente
                        End If
                    End If
                    'AUTOSERVICIO
                    If oTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If oTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasFebrero) * TotDiasVigente
                        End If
                    End If
                Else
                    'INTEGRACION
                    If oTRABAJADOR.ClaveCompania.Trim = "006" Then

                        ' Company 006, category C: ten percent of the daily salary per counted
                        ' day, capped at the exempt limit rounded to whole units. Example:
                        ' SueldoDiario 200 and 15 days gives 300; with a daily reference of 100
                        ' the cap is 1500 and 300 stands, while a reference of 15 would cap it at
                        ' 225.
                        If oTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            VR_UMA_Dia = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            MontoTopeExento = VR_UMA_Dia * TotDiasVigente

                            ' Math.Round without a mode rounds halves to even, so 1500.5 becomes
                            ' 1500 and 1501.5 becomes 1502.
                            MontoTopeExento = Math.Round(MontoTopeExento, 0)

                            .Item("45A").Total = ((oTRABAJADOR.SueldoDiario * 0.1) * TotDiasVigente)

                            If .Item("45A").Total > MontoTopeExento Then
                                .Item("45A").Total = MontoTopeExento
                            End If
                        End If
                    End If
                End If

                ' With Exento zeroed, Gravado always equals Total for 45A.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            ' The error is only shown, not rethrown; 45A fields set before the failure keep their
            ' values.
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46 only when the global Subsidio_Incap is nonzero. The first nonzero
    ''' capture decides the formula: Cap1 days at 40% of the daily salary, Cap2 days at the full
    ''' daily salary, or Cap3 as a fixed amount. Example: SueldoDiario 250 with Cap1 4 gives 250 *
    ''' 0.4 * 4 = 400. With all three captures zero, Total is not written and keeps its prior value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = (oTRABAJADOR.SueldoDiario * 0.4) * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = (oTRABAJADOR.SueldoDiario) * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' Mode 1 makes the whole amount taxable and mode 2 the whole amount exempt;
                    ' any other nonzero mode leaves Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 takes the first nonzero of Cap1, Cap2, Cap3 as its Total; when all are zero,
    ''' Total is left as it was.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' Adds the amount into PGR1, the taxable base read by d_51_ISPT_ and
                ' d_51_ISPT_Proyecta, so it changes tax only when this runs before them; each call
                ' adds again, so a second call in the same calculation doubles the contribution.
                .Item("PGR1").Total += .Item("50").Total

                ' Fully taxable: Exento 0 and Gravado equal to Total.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


#End Region

#Region "DEDUCCIONES"
    ''' <summary>
    ''' Same capture rule as p_50 for concept 56B: the first nonzero of Cap1 to Cap3 becomes Total,
    ''' and nothing changes when all are zero.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                ' Although under deductions, the amount is added to PGR1 and so raises the taxable
                ' base read later by the ISR routines; repeated calls add it again.
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region

#Region "IMPUESTOS"

    ''' <summary>
    ''' When 890Z is captured its Total becomes Cap1; otherwise nothing is written. The inner With
    ''' makes every .Item refer to the concept collection.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("890Z").Capturado Then
                        .Item("890Z").Total = .Item("890Z").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule for 590Z: a captured Cap1 replaces Total, and an uncaptured concept is left as is.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("590Z").Capturado Then
                        .Item("590Z").Total = .Item("590Z").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B, the extra tax on amounts marked with Reglamento 86, by a marginal-rate method.
    ''' The base tax is the monthly-table tax on SueldoDiario * 30. For each of 08A, 31 (net of
    ''' EX31) and 31A, the amount becomes a monthly share (amount / 365 * 30.4); the tax on salary
    ''' plus share minus the base tax is the marginal tax, and marginal tax divided by the share,
    ''' times the full amount, is that concept's contribution.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Se saca el valor de ISPT sin subsidio
        'Se le suma el de la PTU proporcional, marginal de cantidades adicionales y diferencia
        'La diferencia se divide entre la PTU proporcional y se multiplica por el monto de la percepcion
        Try
            With mCONCEPTOS
                Dim impuestoISPT113PTU As New CLS_IMPUESTOS
                Dim impuestoISPT113PTUMargi_Infonavit As New CLS_IMPUESTOS
                Dim impuestoISPT113PTUMargi_FonacotBNP As New CLS_IMPUESTOS

                Dim daysInMonth As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim sueldodiarioform As Double = mTRABAJADOR.SueldoDiario * 30

                Dim percTotdif As Double
                Dim ispt113PTU As Double

                Dim ispt_Infonavit As Double
                Dim difmargiper_Infonavit As Double

                Dim ResultMargipercINFO As Double = 0.0
                Dim ResultMargipercFORD As Double = 0.0

                Dim oPTU As Double

                ' Tax on the monthly salary alone; its ISPT stays fixed and is subtracted in every
                ' marginal calculation below.
                impuestoISPT113PTU.CalculoReglamento113SinSubsEmp_(sueldodiarioform)


                ' A captured 51B takes Cap1 directly and skips all marginal calculations.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        oPTU = .Item("08A").Total
                        ' Example: SueldoDiario 300 gives a base of 9000; oPTU 3650 gives a share
                        ' of 3650 / 365 * 30.4 = 304. If the tax on 9304 exceeds the tax on 9000
                        ' by 30.4, the rate is 0.1 and the contribution is 3650 * 0.1 = 365.
                        ispt113PTU = (oPTU / 365) * 30.4
                        percTotdif = sueldodiarioform + ispt113PTU

                        ' The same CLS_IMPUESTOS object is reused for each concept, and its ISPT
                        ' is read right after each calculation, so every difference uses the
                        ' figures just computed.
                        impuestoISPT113PTUMargi_Infonavit.CalculoReglamento113SinSubsEmp_(percTotdif)
                        ispt_Infonavit = impuestoISPT113PTUMargi_Infonavit.ISPT - impuestoISPT113PTU.ISPT

                        ' A zero amount gives a zero share; the guard avoids dividing by it and
                        ' contributes 0.
                        If ispt113PTU <> 0 Then
                            difmargiper_Infonavit = (ispt_Infonavit / ispt113PTU)
                            ' The 08A result is assigned to ResultMargipercINFO while 31 and 31A
                            ' add into ResultMargipercFORD; both start at 0 on every call and are
                            ' summed into 51B.
                            ResultMargipercINFO = (oPTU * difmargiper_Infonavit)
                        Else
                            ResultMargipercINFO = 0
                        End If
                    Else
                        ResultMargipercINFO = 0
                    End If
                    'PTU
                    If .Item("31").Reglamento = 86 Then
                        ' For 31 only the part above EX31 is used; e.g. Total 5000 with EX31 1500
                        ' gives 3500.
                        oPTU = .Item("31").Total - .Item("EX31").Total

                        ispt113PTU = (oPTU / 365) * 30.4
                        percTotdif = sueldodiarioform + ispt113PTU

                        impuestoISPT113PTUMargi_Infonavit.CalculoReglamento113SinSubsEmp_(percTotdif)
                        ispt_Infonavit = impuestoISPT113PTUMargi_Infonavit.ISPT - impuestoISPT113PTU.ISPT

                        If ispt113PTU <> 0 Then
                            difmargiper_Infonavit = (ispt_Infonavit / ispt113PTU)
                            ResultMargipercFORD += (oPTU * difmargiper_Infonavit)
                        Else
                            ResultMargipercFORD += 0
                        End If
                    Else
                        ResultMargipercFORD += 0
                    End If
                    'PTU 31A

                    If .Item("31A").Reglamento = 86 Then
                        oPTU = .Item("31A").Total

                        ispt113PTU = (oPTU / 365) * 30.4
                        percTotdif = sueldodiarioform + ispt113PTU

                        impuestoISPT113PTUMargi_Infonavit.CalculoReglamento113SinSubsEmp_(percTotdif)
                        ispt_Infonavit = impuestoISPT113PTUMargi_Infonavit.ISPT - impuestoISPT113PTU.ISPT

                        If ispt113PTU <> 0 Then
                            difmargiper_Infonavit = (ispt_Infonavit / ispt113PTU)
                            ResultMargipercFORD += (oPTU * difmargiper_Infonavit)
                        Else
                            ResultMargipercFORD += 0
                        End If
                    Else
                        ResultMargipercFORD += 0
                    End If

                    ' The sum of all contributions becomes 51B, and a negative sum is clamped to
                    ' 0.
                    .Item("51B").Total = (ResultMargipercFORD + ResultMargipercINFO)

                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the whole ISR calculation to CalculaISRNominaSegunTabla; being Overridable, a
    ''' derived class can replace it, and failures are only shown in a message box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly ISR for the period. This period's days and taxable income are combined with the
    ''' amounts accumulated this month in mANUALES; in the last period of the month the full monthly
    ''' tax is computed and what was already charged is subtracted, otherwise a projected month is
    ''' taxed and prorated to this period's days. The net of IMP1 and CRED goes to 51 or 51A,
    ''' followed by a month-end adjustment for negative tax and manual overrides.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim oPERIODO = mPERIODO
                Dim oMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' TDias, the global DiasProyecta, is the length of the projected month, used both
                ' to scale income up and to prorate tax down.
                Dim TDias As Double = gPARAMS02.DiasProyecta

                Dim ImpuestoBase As Double

                Dim DifMensuales As Double
                Dim DifMensualesAP As Double
                Dim TotDifMen As Double

                Dim Diferencia As Double


                'IMPUESTO MENSUAL **********************************************************
                TotDifMen = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                'MODIFICACION PERDIDA DE DIA DE INCAPACIDADES
                TotDifMen = TotDifMen - CDbl(.Item("DAUS").Total)

                ' TotDifMen, set above, counts this period's days (DVIG, SEPD, DPEND, DVAC, DIASC
                ' minus DAUS); the same sum over AcumuladoMensual gives days already paid this
                ' month, and DifMensuales adds both as the divisor for the projection.
                DifMensualesAP = oMANUALES.Item("DVIG").AcumuladoMensual + oMANUALES.Item("SEPD").AcumuladoMensual + oMANUALES.Item("DPEND").AcumuladoMensual + oMANUALES.Item("DVAC").AcumuladoMensual + oMANUALES.Item("DIASC").AcumuladoMensual
                'MODIFICACION PERDIDA DE DIA DE INCAPACIDADES
                DifMensualesAP = DifMensualesAP - CDbl(oMANUALES.Item("DAUS").AcumuladoMensual)

                DifMensuales = TotDifMen + DifMensualesAP

                ' Tax is computed only when the period has taxable income in PGR1 or PSGR;
                ' otherwise IMP1, SUBS and CRED are zeroed.
                If (.Item("PGR1").Total + .Item("PSGR").Total) > 0 Then
                    ' At month end the base is the actual monthly total of PGR1 and PSGR,
                    ' accumulated plus current, without projection; in both cases a period with no
                    ' counted days (TotDifMen of 0 or less) gets a base of 0.
                    If oPERIODO.IsMesFin Then
                        ImpuestoBase = IIf(TotDifMen > 0, (oMANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + oMANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                    Else
                        ' Other periods project to a month of TDias days: month-to-date taxable
                        ' income divided by month-to-date days, times TDias. Example: 7000 over 7
                        ' days with TDias 30.4 gives 30400. With no days the base is 0.
                        ImpuestoBase = IIf(TotDifMen > 0, ((oMANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + oMANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / DifMensuales) * TDias, 0)
                    End If

                    ' A captured PGR1 (first nonzero of Cap1 to Cap3) overwrites both the period's
                    ' PGR1 and the base, bypassing projection and accumulation.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        ImpuestoBase = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        ImpuestoBase = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        ImpuestoBase = .Item("PGR1").Total
                    End If

                    ' Each lookup returns the bracket row for the base; table 113 supplies the tax
                    ' bracket and table 115 the credit.
                    Dim tabimpuesto113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImpuestoBase)
                    Dim tabimpuesto114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImpuestoBase)
                    Dim tabimpuesto115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImpuestoBase)

                    Dim ISRLi_mensual As Double
                    Dim ISRCf_mensual As Double
                    Dim ISRApE_mensual As Double
                    Dim ISRMar_mensual As Double


                    ISRLi_mensual = tabimpuesto113.LimiteInferior
                    ISRCf_mensual = tabimpuesto113.CuotaFija
                    ISRApE_mensual = tabimpuesto113.Excedente / 100 'Excedente ya viene en 100 % se divide solo para validar
                    ' Example: base 10000 in a bracket with LimiteInferior 7000, CuotaFija 400 and
                    ' Excedente 20 gives (10000 − 7000) * 0.20 + 400 = 1000.
                    ISRMar_mensual = (ImpuestoBase - ISRLi_mensual) * ISRApE_mensual
                    ISRMar_mensual = ISRMar_mensual + ISRCf_mensual

                    'En el ultimo periodo del mes se resta lo acumulado, en los demas se proporciona a los dias del periodo
                    If oPERIODO.IsMesFin Then
                        ' At month end the IMP1 already charged this month is subtracted, so this
                        ' period carries the rest; e.g. 1000 owed with 700 accumulated leaves 300,
                        ' and a negative result means more was charged than owed.
                        ISRMar_mensual = ISRMar_mensual - oMANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        ' In other periods the monthly tax is prorated to the counted days: 1000 /
                        ' 30.4 * 7 ≈ 230.26.
                        ISRMar_mensual = ((ISRMar_mensual / TDias) * TotDifMen)

                    End If

                    .Item("IMP1").Total = ISRMar_mensual

                    'modificacion manual.... se asigna de manera manual
                    If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1

                    ' SUBS is zeroed in the taxable branch as well.
                    .Item("SUBS").Total = 0

                    Dim CredRestPor As Double
                    Dim Cred_mensual As Double

                    ' The credit is table 115's CuotaFija for the base. At month end the amount
                    ' already granted is subtracted and the remainder scaled by TotDifMen /
                    ' oPERIODO.Dias; e.g. 400 − 300 = 100 over a 7-day period with 7 counted days
                    ' stays 100. In other periods it is 400 / 30.4 * 7 ≈ 92.11.
                    CredRestPor = tabimpuesto115.CuotaFija
                    If oPERIODO.IsMesFin Then
                        Cred_mensual = CredRestPor - oMANUALES.Item("CRED").AcumuladoMensual
                        Cred_mensual = (Cred_mensual / oPERIODO.Dias) * TotDifMen
                    Else

                        Cred_mensual = ((CredRestPor / TDias) * TotDifMen)
                    End If

                    .Item("CRED").Total = Cred_mensual

                    'modificacion manual.... se asigna de manera manual
                    If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If


                '***************************************************************************
                'Reduccion del Subsidio si se ausenta NO APLICA YA QUE LA PL NO APLICARIA
                '***************************************************************************

                'Esto resta lo ya calculado para sacar el resto mensual y lo deja acumulado en la semana
                Diferencia = .Item("IMP1").Total - .Item("CRED").Total

                'DEJAMOS DOS 51 Y 51A PARA SEPARAR IMPUESTOS
                If Diferencia > 0 Then
                    ' A positive net goes to 51 and a negative net to 51A as a negative amount;
                    ' when the net is exactly 0 neither is written and both keep their prior
                    ' totals.
                    .Item("51").Total = Diferencia
                    .Item("51A").Total = 0
                ElseIf Diferencia < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = Diferencia
                End If

                'Solo en el ultimo periodo del mes es cuando se hace el ajuste
                If oPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                    ' DiasMes is the day count of the start month; TotDiasMen is current plus
                    ' accumulated days (DVIG, SEPD, DPEND, DVAC) minus DAUS and the absolute value
                    ' of DINCAP, so incapacity days reduce the count whether stored positive or
                    ' negative.
                    Dim DiasMes = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
                    Dim TotDiasMen = 0.0
                    'total de dias mensualizados
                    TotDiasMen += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    TotDiasMen = TotDiasMen - (CDbl(.Item("DAUS").Total) + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                    TotDiasMen += oMANUALES.Item("DVIG").AcumuladoMensual + oMANUALES.Item("SEPD").AcumuladoMensual + oMANUALES.Item("DPEND").AcumuladoMensual + oMANUALES.Item("DVAC").AcumuladoMensual
                    TotDiasMen = TotDiasMen - (CDbl(oMANUALES.Item("DAUS").AcumuladoMensual) + IIf(oMANUALES.Item("DINCAP").AcumuladoMensual < 0, oMANUALES.Item("DINCAP").AcumuladoMensual * -1, oMANUALES.Item("DINCAP").AcumuladoMensual))

                    ' When Aplica_Dev_ISR is set and the month-end IMP1 is negative, 800 receives
                    ' that amount as a positive value, 51 is cleared, and 51A becomes minus the
                    ' credit prorated to days paid; e.g. CRED 300 in a 30-day month with 28 days
                    ' gives 51A = −280.
                    If oTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1

                        .Item("51").Total = 0
                        .Item("51A").Total = (((.Item("CRED").Total / DiasMes) * TotDiasMen) * -1)
                        '----> VALIDACIONES PARA SUBSIDIO <-----
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                        '--->SI NO SE APLICA DEVOLUCION EL IMPUESTO A FAVOR
                    ElseIf oTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                        ' When Aplica_Dev_ISR is False, a negative month-end tax is discarded:
                        ' IMP1, CRED, 51 and 51A are all zeroed.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0

                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Manual captures apply last: a captured 51 takes Cap1 and clears 51A; 51A is
                ' checked afterwards, so if both are captured 51A prevails and 51 ends at 0.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With
        Catch ex As Exception
            ' The message includes the worker's Clave so the failing worker can be identified.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' ISR by projecting this period's taxable income over the periods left in the month. The
    ''' monthly tax and credit, less what was already charged this month, are spread evenly over the
    ''' remaining periods, the current one included.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim oPERIODO = mPERIODO
                Dim oMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' Example: SecuenciasMes 4 and SecuenciaActual 2 give 3 periods left; a sequence
                ' past the month's count would give 0 or less and is raised to 1 so the divisions
                ' below stay defined.
                Dim FaltanSemPeriodos As Integer = (oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual) + 1
                If FaltanSemPeriodos <= 0 Then FaltanSemPeriodos = 1

                Dim ImpuestoBase As Double


                Dim ISRLi As Double
                Dim ISRCf As Double
                Dim ISRApE As Double
                Dim ISRMar As Double

                Dim CredRestPor As Double

                Dim Diferencia As Double

                'calculo del impuesto solo en base al sueldo no se incluyen ex y exento horas extras
                If .Item("PGR1").Capturado Then 'MODIFICACION MANUALES EDO DE NOMINA
                    ' A captured PGR1 takes Cap1 only and is used as the base as is, without
                    ' projection or accumulation.
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    ImpuestoBase = .Item("PGR1").Total
                Else
                    ' Projection: the current PGR1 repeated for each remaining period plus the
                    ' month's accumulated PGR1; e.g. 2000 * 3 + 2000 = 8000. PSGR is not part of
                    ' this base.
                    ImpuestoBase = .Item("PGR1").Total * FaltanSemPeriodos + oMANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' Tax runs only when this period's PGR1 is positive, so a captured Cap1 of 0
                ' zeroes IMP1, CRED and SUBS.
                If .Item("PGR1").Total > 0 Then

                    Dim tabimpuesto113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImpuestoBase)
                    Dim tabimpuesto114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImpuestoBase)
                    Dim tabimpuesto115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImpuestoBase)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        'IMPUESTO PROVISORIO MENSUAL.-

                        ISRLi = tabimpuesto113.LimiteInferior
                        ISRCf = tabimpuesto113.CuotaFija
                        ISRApE = tabimpuesto113.Excedente / 100 'Excedente ya viene en 100 % se divide solo para validar
                        ISRMar = (ImpuestoBase - ISRLi) * ISRApE
                        ISRMar = ISRMar + ISRCf
                        ' Monthly tax less IMP1 already charged; e.g. base 8000 in a bracket with
                        ' LimiteInferior 7000, CuotaFija 400 and Excedente 20 gives 600, and with
                        ' 300 accumulated leaves 300.
                        .Item("IMP1").Total = ISRMar - oMANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    'CREDITO AL SALARIO
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        ' Credit likewise: table 115's CuotaFija less the CRED already granted
                        ' this month.
                        CredRestPor = tabimpuesto115.CuotaFija
                        .Item("CRED").Total = CredRestPor - oMANUALES.Item("CRED").AcumuladoMensual
                    End If


                    ' Both are split evenly over the remaining periods, captured values included;
                    ' e.g. 300 / 3 = 100 for this period.
                    .Item("IMP1").Total = .Item("IMP1").Total / FaltanSemPeriodos
                    .Item("CRED").Total = .Item("CRED").Total / FaltanSemPeriodos
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If


                'Reduccion del Subsidio si se ausenta NO APLICA YA QUE LA PL NO APLICARIA


                'Esto resta lo ya calculado para sacar el resto mensual y lo deja acumulado en la semana
                Diferencia = .Item("IMP1").Total - .Item("CRED").Total

                ' Same split as d_51_ISPT_: a positive net to 51, a negative net to 51A, and a
                ' zero net writes neither; there is no month-end adjustment here.
                If Diferencia > 0 Then
                    .Item("51").Total = Diferencia
                    .Item("51A").Total = 0
                ElseIf Diferencia < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = Diferencia
                End If

                If .Item("51").Capturado Then
                    ' A captured 51 takes the first nonzero of Cap1 to Cap3; if all are zero the
                    ' computed 51 stays, but 51A is still cleared.
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    'dejo 51A en 0
                    .Item("51A").Total = 0
                End If
                ' Checked after 51, so when both are captured 51A prevails and 51 ends at 0.
                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    'dejo 51 en 0
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged; failures of
    ''' that call are only shown in a message box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

#End Region

#End Region


End Class
