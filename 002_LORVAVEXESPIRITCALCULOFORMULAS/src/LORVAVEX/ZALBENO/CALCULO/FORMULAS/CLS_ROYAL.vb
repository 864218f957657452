' Computes one worker's payroll deduction concepts for a period by reading and writing the Total
' of entries in a concept collection keyed by code strings. Each function first checks whether its
' concept was captured by hand and, if so, takes a captured amount; otherwise it derives the total
' from other concepts' totals, worker fields, global parameters and in-memory DataTables. No
' function returns a value, so results exist only as Totals left in the shared collection. Totals
' read from other concepts are whatever the collection holds at call time, so the order in which
' these functions run decides what they see. Any exception is shown in a message box prefixed with
' the function name and is not rethrown, so totals written before the failure stay in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS
Imports System.Math
Imports LORVAVEX.ZALBENO.CALCULO.REPORTES
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports System.Windows.Forms
Imports System.Data.OleDb

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_ROYAL
        Implements I_FORMULARIO

        ''' <summary>
        ''' Computes the social security deduction into concept 52 and clears 52A. A captured amount
        ''' wins. Otherwise, if the worker had a movement inside the period, the days are split into
        ''' two segments priced at the previous and current integrated salary and the results are
        ''' added. Without a movement, one segment at the current salary is used. The minimum-salary
        ''' check at the end runs on every path, including captured amounts.
        ''' </summary>
        Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Try
                '************************************************************************************
                Dim lCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim ldPERCEPCIONES As Double
                lCOLLECTION_CONCEPTOS = mCONCEPTOS

                Dim lPERIODO As CLS_PERIODO
                lPERIODO = mPERIODO

                Dim TRABAJADOR As CLS_TRABAJADORc
                TRABAJADOR = mTRABAJADOR

                Dim dSueldoIntegrado As Double
                Dim UMA As Double, SMG_DF As Double, CUOTA_FIJA As Double
                Dim GMP_EXC_PATRONAL As Double, GMP_EXC_TRABAJADOR As Double, RIESGO_TRABAJO As Double
                Dim INVALIDEZ As Double, CESANTIA As Double, GUARDERIAS_P_S As Double, ENFERMEDAD_MATER As Double
                Dim dCPT As Double ' % Cuota Patronal
                Dim dPDT As Double '% Prestaciones en dinero
                Dim CRPT As Double ' % Cuota Riesgo Patro
                Dim IVT As Double '% Invalidez y Vida
                Dim CVT As Double '% Cesantía y veje
                Dim CVST As Integer 'Cresantia y vejez trabajador minimo
                Dim IVST As Integer 'Invalidéz y vida traajador maximo
                Dim dDAUS As Integer
                Dim dDINCAP As Integer
                Dim dDIASBIMESTRE As Integer
                Dim dIMSS_ANTERIOR As Double
                Dim dIMSS_ACTUAL As Double
                UMA = gPARAMS02.UMA_Diario
                SMG_DF = gPARAMS02.UMA_Diario

                Dim dDIAS As Double
                Dim dDiasXSalario As Double
                Dim aDiasXDiferSalInt As Double
                Dim dDiasDiferencia As Double


                'Dias que trabajo con uno y otros salarios
                If lCOLLECTION_CONCEPTOS.ITEM("50").Capturado Then
                    ' If concept 50 is captured, the contribution days are the days worked less
                    ' vacation and DPXP days, for example 15 - (2 + 1) = 12. Otherwise the DVIG
                    ' total is used as is.
                    dDIAS = TRABAJADOR.DiasTrabajados - (lCOLLECTION_CONCEPTOS.ITEM("DVAC").Total + lCOLLECTION_CONCEPTOS.ITEM("DPXP").Total)
                Else
                    dDIAS = lCOLLECTION_CONCEPTOS.ITEM("DVIG").Total
                End If

                ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, checked in that
                ' order. If all three are zero, it takes 0.
                If lCOLLECTION_CONCEPTOS.ITEM("52").Capturado Then
                    If lCOLLECTION_CONCEPTOS.ITEM("52").Cap1 <> 0 Then
                        lCOLLECTION_CONCEPTOS.ITEM("52").Total = lCOLLECTION_CONCEPTOS.ITEM("52").Cap1
                    ElseIf lCOLLECTION_CONCEPTOS.ITEM("52").Cap2 <> 0 Then
                        lCOLLECTION_CONCEPTOS.ITEM("52").Total = lCOLLECTION_CONCEPTOS.ITEM("52").Cap2
                    ElseIf lCOLLECTION_CONCEPTOS.ITEM("52").Cap3 <> 0 Then
                        lCOLLECTION_CONCEPTOS.ITEM("52").Total = lCOLLECTION_CONCEPTOS.ITEM("52").Cap3
                    Else
                        lCOLLECTION_CONCEPTOS.ITEM("52").Total = 0
                    End If
                Else


                    ' Split case. The days not covered by DiasMovimiento are priced at
                    ' SalarioIntegradoAnterior, and the DiasMovimiento days at the current
                    ' SueldoIntegrado. For example, 15 days with 6 movement days gives 9 days at
                    ' the previous salary and 6 at the current one.
                    If TRABAJADOR.MovimientoEnPeriodoActual(TRABAJADOR, lPERIODO.FechaInicial, lPERIODO.FechaFinal) Then
                        dDiasDiferencia = dDIAS - TRABAJADOR.DiasMovimiento
                        dDiasXSalario = TRABAJADOR.DiasMovimiento

                        aDiasXDiferSalInt = ((lCOLLECTION_CONCEPTOS.ITEM("DVAC").Total * lCOLLECTION_CONCEPTOS.ITEM("21").Total) + lCOLLECTION_CONCEPTOS.ITEM("30").Total) / 365

                        'Si existe prima vacacional y aguinaldo para promediar lo sumamos
                        dSueldoIntegrado = (lCOLLECTION_CONCEPTOS.ITEM("10").Total + lCOLLECTION_CONCEPTOS.ITEM("19").Total + lCOLLECTION_CONCEPTOS.ITEM("18").Total + lCOLLECTION_CONCEPTOS.ITEM("17").Total +
                                            lCOLLECTION_CONCEPTOS.ITEM("45").Total) / TRABAJADOR.DiasTrabajados '20-9-13 se agrego 45

                        ENFERMEDAD_MATER = TRABAJADOR.SalarioIntegradoAnterior
                        ' Takes the rate row with the latest FECHA not after the current moment.
                        ' If no row matches, all rates keep their current values, which are zero
                        ' on this first read, and every component then comes out 0.
                        Dim aPorcentajesIMSS As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                        If aPorcentajesIMSS.Length > 0 Then
                            Dim rPorcentajesIMSS As DataRow
                            rPorcentajesIMSS = aPorcentajesIMSS(0)

                            ' Null columns become 0. CVST and IVST are Integer, so a fractional
                            ' multiplier read from the table is rounded when it is assigned.
                            dCPT = IIf(Not IsDBNull(rPorcentajesIMSS("cpt")), rPorcentajesIMSS("cpt"), 0)
                            dPDT = IIf(Not IsDBNull(rPorcentajesIMSS("pdt")), rPorcentajesIMSS("pdt"), 0)
                            CRPT = IIf(Not IsDBNull(rPorcentajesIMSS("crpt")), rPorcentajesIMSS("crpt"), 0)
                            IVT = IIf(Not IsDBNull(rPorcentajesIMSS("ivt")), rPorcentajesIMSS("ivt"), 0)
                            CVT = IIf(Not IsDBNull(rPorcentajesIMSS("cvt")), rPorcentajesIMSS("cvt"), 0)
                            CVST = IIf(Not IsDBNull(rPorcentajesIMSS("cvst")), rPorcentajesIMSS("cvst"), 0)
                            IVST = IIf(Not IsDBNull(rPorcentajesIMSS("ivst")), rPorcentajesIMSS("ivst"), 0)
                        End If


                        ' CInt rounds to the nearest even integer on halves, so 8.5 days becomes 8
                        ' and 9.5 becomes 10. The absence days (DAUS) are added only to the
                        ' fixed-quota and medical components below, not to invalidity or
                        ' retirement.
                        dDIASBIMESTRE = CInt(dDiasDiferencia)
                        dDAUS = CInt(lCOLLECTION_CONCEPTOS.ITEM("DAUS").Total)
                        dDINCAP = CInt(lCOLLECTION_CONCEPTOS.ITEM("DINCAP").Total)


                        ' catorcenal
                        CUOTA_FIJA = (ENFERMEDAD_MATER - UMA * 3) * (dCPT / 100) * (dDIASBIMESTRE + dDAUS)


                        'Si la cuota fija cae en negativo asignamos cero
                        If CUOTA_FIJA < 0 Then CUOTA_FIJA = 0
                        'calculo de gmp excedente patronal
                        GMP_EXC_PATRONAL = ENFERMEDAD_MATER * (dPDT / 100) * (dDIASBIMESTRE + dDAUS)

                        'Calculo de gmp excedente trabajador
                        GMP_EXC_TRABAJADOR = ENFERMEDAD_MATER * (CRPT / 100) * (dDIASBIMESTRE + dDAUS)

                        ' Invalidity base: the salary is capped at IVST times UMA. For example,
                        ' with UMA 100 and IVST 25 the cap is 2500, so a salary of 3000 is charged
                        ' as 2500 × IVT% × days. The fixed quota above charges only the part of
                        ' the salary over 3 UMA; with UMA 100, a salary of 250 gives a negative
                        ' value that is clamped to 0.
                        If TRABAJADOR.SalarioIntegradoAnterior >= (IVST * UMA) Then
                            INVALIDEZ = UMA * IVST * (IVT / 100) * dDIASBIMESTRE
                        Else
                            INVALIDEZ = TRABAJADOR.SalarioIntegradoAnterior * (IVT / 100) * dDIASBIMESTRE
                        End If

                        ' Retirement (cesantía) base uses the same capping rule, with CVST as the
                        ' cap multiplier and CVT as the rate.
                        If TRABAJADOR.SalarioIntegradoAnterior >= (CVST * UMA) Then
                            CESANTIA = UMA * CVST * (CVT / 100) * dDIASBIMESTRE
                        Else
                            CESANTIA = TRABAJADOR.SalarioIntegradoAnterior * (CVT / 100) * dDIASBIMESTRE
                        End If

                        'Limpiamos si cae en negativo
                        If CUOTA_FIJA < 0 Then CUOTA_FIJA = 0


                        ' The first segment's total, at the previous integrated salary, is the sum
                        ' of the five components.
                        dIMSS_ANTERIOR = CUOTA_FIJA + GMP_EXC_PATRONAL + GMP_EXC_TRABAJADOR + INVALIDEZ + CESANTIA

                        aDiasXDiferSalInt = ((lCOLLECTION_CONCEPTOS.ITEM("DVAC").Total * lCOLLECTION_CONCEPTOS.ITEM("21").Total) + lCOLLECTION_CONCEPTOS.ITEM("30").Total) / 365

                        'Si existe prima vacacional y aguinaldo para promediar lo sumamos
                        dSueldoIntegrado = (lCOLLECTION_CONCEPTOS.ITEM("10").Total + lCOLLECTION_CONCEPTOS.ITEM("19").Total + lCOLLECTION_CONCEPTOS.ITEM("18").Total + lCOLLECTION_CONCEPTOS.ITEM("17").Total +
                                            lCOLLECTION_CONCEPTOS.ITEM("45").Total) / TRABAJADOR.DiasTrabajados '20-9-13 se agrego 45

                        ' The second segment repeats the same formulas with the current
                        ' SueldoIntegrado. The rate row is read again with the same query, so it
                        ' gives the same values as the first segment.
                        ENFERMEDAD_MATER = TRABAJADOR.SueldoIntegrado
                        Dim aPrcentajesIMSs As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                        If aPrcentajesIMSs.Length > 0 Then
                            Dim rPorcentajesIMSS As DataRow
                            rPorcentajesIMSS = aPrcentajesIMSs(0)

                            dCPT = IIf(Not IsDBNull(rPorcentajesIMSS("cpt")), rPorcentajesIMSS("cpt"), 0)
                            dPDT = IIf(Not IsDBNull(rPorcentajesIMSS("pdt")), rPorcentajesIMSS("pdt"), 0)
                            CRPT = IIf(Not IsDBNull(rPorcentajesIMSS("crpt")), rPorcentajesIMSS("crpt"), 0)
                            IVT = IIf(Not IsDBNull(rPorcentajesIMSS("ivt")), rPorcentajesIMSS("ivt"), 0)
                            CVT = IIf(Not IsDBNull(rPorcentajesIMSS("cvt")), rPorcentajesIMSS("cvt"), 0)
                            CVST = IIf(Not IsDBNull(rPorcentajesIMSS("cvst")), rPorcentajesIMSS("cvst"), 0)
                            IVST = IIf(Not IsDBNull(rPorcentajesIMSS("ivst")), rPorcentajesIMSS("ivst"), 0)
                        End If

                        ' This segment covers only the movement days. DAUS is forced to 0 here so
                        ' that absence days are counted only once, in the first segment.
                        dDIASBIMESTRE = CInt(dDiasXSalario)
                        dDAUS = 0
                        dDINCAP = CInt(lCOLLECTION_CONCEPTOS.ITEM("DINCAP").Total)


                        ' catorcenal
                        CUOTA_FIJA = (ENFERMEDAD_MATER - UMA * 3) * (dCPT / 100) * (dDIASBIMESTRE + dDAUS)

                        'Si la cuota fija cae en negativo asignamos cero
                        If CUOTA_FIJA < 0 Then CUOTA_FIJA = 0
                        'calculo de gmp excedente patronal
                        GMP_EXC_PATRONAL = ENFERMEDAD_MATER * (dPDT / 100) * (dDIASBIMESTRE + dDAUS)

                        'Calculo de gmp excedente trabajador
                        GMP_EXC_TRABAJADOR = ENFERMEDAD_MATER * (CRPT / 100) * (dDIASBIMESTRE + dDAUS)

                        If TRABAJADOR.SueldoIntegrado >= (IVST * UMA) Then
                            INVALIDEZ = UMA * IVST * (IVT / 100) * dDIASBIMESTRE
                        Else
                            INVALIDEZ = TRABAJADOR.SueldoIntegrado * (IVT / 100) * dDIASBIMESTRE
                        End If

                        If TRABAJADOR.SueldoIntegrado >= (CVST * UMA) Then
                            CESANTIA = UMA * CVST * (CVT / 100) * dDIASBIMESTRE
                        Else
                            CESANTIA = TRABAJADOR.SueldoIntegrado * (CVT / 100) * dDIASBIMESTRE
                        End If

                        'Limpiamos si cae en negativo
                        If CUOTA_FIJA < 0 Then CUOTA_FIJA = 0
                        ' The second segment's total, at the current salary.
                        dIMSS_ACTUAL = CUOTA_FIJA + GMP_EXC_PATRONAL + GMP_EXC_TRABAJADOR + INVALIDEZ + CESANTIA

                        lCOLLECTION_CONCEPTOS.ITEM("52A").Total = 0
                        ' Concept 52 holds the sum of both segments. For example, 120.50 + 80.25
                        ' gives 200.75.
                        lCOLLECTION_CONCEPTOS.ITEM("52").Total = dIMSS_ANTERIOR + dIMSS_ACTUAL

                    Else
                        ' Single-segment case: the whole period is priced at the current
                        ' SueldoIntegrado.
                        aDiasXDiferSalInt = ((lCOLLECTION_CONCEPTOS.ITEM("DVAC").Total * lCOLLECTION_CONCEPTOS.ITEM("21").Total) + lCOLLECTION_CONCEPTOS.ITEM("30").Total) / 365

                        'Si existe prima vacacional y aguinaldo para promediar lo sumamos
                        dSueldoIntegrado = (lCOLLECTION_CONCEPTOS.ITEM("10").Total + lCOLLECTION_CONCEPTOS.ITEM("19").Total + lCOLLECTION_CONCEPTOS.ITEM("18").Total + lCOLLECTION_CONCEPTOS.ITEM("17").Total +
                                            lCOLLECTION_CONCEPTOS.ITEM("45").Total) / TRABAJADOR.DiasTrabajados '20-9-13 se agrego 45

                        ENFERMEDAD_MATER = TRABAJADOR.SueldoIntegrado
                        Dim aPorcentajesIMSS As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                        If aPorcentajesIMSS.Length > 0 Then
                            Dim rPorcentajesIMSS As DataRow
                            rPorcentajesIMSS = aPorcentajesIMSS(0)

                            dCPT = IIf(Not IsDBNull(rPorcentajesIMSS("cpt")), rPorcentajesIMSS("cpt"), 0)
                            dPDT = IIf(Not IsDBNull(rPorcentajesIMSS("pdt")), rPorcentajesIMSS("pdt"), 0)
                            CRPT = IIf(Not IsDBNull(rPorcentajesIMSS("crpt")), rPorcentajesIMSS("crpt"), 0)
                            IVT = IIf(Not IsDBNull(rPorcentajesIMSS("ivt")), rPorcentajesIMSS("ivt"), 0)
                            CVT = IIf(Not IsDBNull(rPorcentajesIMSS("cvt")), rPorcentajesIMSS("cvt"), 0)
                            CVST = IIf(Not IsDBNull(rPorcentajesIMSS("cvst")), rPorcentajesIMSS("cvst"), 0)
                            IVST = IIf(Not IsDBNull(rPorcentajesIMSS("ivst")), rPorcentajesIMSS("ivst"), 0)
                        End If

                        ' Days here are the contribution days plus DPEND and DVAC, rounded with
                        ' CInt. The split branch above does not add these two.
                        dDIASBIMESTRE = CInt(dDIAS + lCOLLECTION_CONCEPTOS.ITEM("DPEND").Total + lCOLLECTION_CONCEPTOS.ITEM("DVAC").Total)
                        dDAUS = CInt(lCOLLECTION_CONCEPTOS.ITEM("DAUS").Total)
                        dDINCAP = CInt(lCOLLECTION_CONCEPTOS.ITEM("DINCAP").Total)


                        ' catorcenal
                        CUOTA_FIJA = (ENFERMEDAD_MATER - UMA * 3) * (dCPT / 100) * (dDIASBIMESTRE + dDAUS)

                        'Si la cuota fija cae en negativo asignamos cero
                        If CUOTA_FIJA < 0 Then CUOTA_FIJA = 0
                        'calculo de gmp excedente patronal
                        GMP_EXC_PATRONAL = ENFERMEDAD_MATER * (dPDT / 100) * (dDIASBIMESTRE + dDAUS)

                        'Calculo de gmp excedente trabajador
                        GMP_EXC_TRABAJADOR = ENFERMEDAD_MATER * (CRPT / 100) * (dDIASBIMESTRE + dDAUS)

                        If TRABAJADOR.SueldoIntegrado >= (IVST * UMA) Then
                            INVALIDEZ = UMA * IVST * (IVT / 100) * dDIASBIMESTRE
                        Else
                            INVALIDEZ = TRABAJADOR.SueldoIntegrado * (IVT / 100) * dDIASBIMESTRE
                        End If

                        If TRABAJADOR.SueldoIntegrado >= (CVST * UMA) Then
                            CESANTIA = UMA * CVST * (CVT / 100) * dDIASBIMESTRE
                        Else
                            CESANTIA = TRABAJADOR.SueldoIntegrado * (CVT / 100) * dDIASBIMESTRE
                        End If

                        'Limpiamos si cae en negativo
                        If CUOTA_FIJA < 0 Then CUOTA_FIJA = 0
                        ' The five components are summed as in the split branch, and 52A is
                        ' cleared after 52 is written.
                        lCOLLECTION_CONCEPTOS.ITEM("52").Total = CUOTA_FIJA + GMP_EXC_PATRONAL + GMP_EXC_TRABAJADOR + INVALIDEZ + CESANTIA

                        lCOLLECTION_CONCEPTOS.ITEM("52A").Total = 0
                    End If
                End If
                ' Runs after every path, including captured amounts. When the current integrated
                ' salary is below 1.0452 times SalarioMinimoDf, both 52 and 52A become 0. For
                ' example, with a minimum of 100 the threshold is 104.52.
                If TRABAJADOR.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    lCOLLECTION_CONCEPTOS.ITEM("52").Total = 0
                    lCOLLECTION_CONCEPTOS.ITEM("52A").Total = 0
                End If

            Catch ex As Exception
                ' The error is only displayed. Any Totals already assigned in this call keep their
                ' values.
                Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
            Finally

            End Try
        End Function

        ''' <summary>
        ''' Vouchers concept 53. When it is captured with a nonzero Cap1, that amount is written to
        ''' both 53 and 45, so later readers of 45 see the captured figure. When it is captured with
        ''' Cap1 = 0, neither total is touched. When it is not captured, 53 copies the current total
        ''' of 45.
        ''' </summary>
        Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Try
                '************************************************************************************
                Dim lCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                lCOLLECTION_CONCEPTOS = mCONCEPTOS


                If lCOLLECTION_CONCEPTOS.ITEM("53").Capturado Then
                    If lCOLLECTION_CONCEPTOS.ITEM("53").Cap1 <> 0 Then
                        lCOLLECTION_CONCEPTOS.ITEM("53").Total = lCOLLECTION_CONCEPTOS.ITEM("53").Cap1
                        lCOLLECTION_CONCEPTOS.ITEM("45").Total = lCOLLECTION_CONCEPTOS.ITEM("53").Cap1
                    End If
                Else
                    lCOLLECTION_CONCEPTOS.ITEM("53").Total = lCOLLECTION_CONCEPTOS.ITEM("45").Total
                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
            Finally

            End Try
        End Function
        ''' <summary>
        ''' Savings fund concept 54 and its counterpart 54A get the same amount. That is Cap1 when
        ''' 54 is captured with a nonzero Cap1; with Cap1 = 0 both are left unchanged. When 54 is
        ''' not captured, both copy the current total of concept 42. The balances and annual
        ''' collections passed in are not read.
        ''' </summary>
        Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               Optional ByVal mANUALES As CLS_COLLECTION_CONCEPTOS = Nothing)
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Try
                '************************************************************************************
                Dim lCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                lCOLLECTION_CONCEPTOS = mCONCEPTOS

                If lCOLLECTION_CONCEPTOS.ITEM("54").Capturado Then
                    If lCOLLECTION_CONCEPTOS.ITEM("54").Cap1 <> 0 Then
                        lCOLLECTION_CONCEPTOS.ITEM("54").Total = lCOLLECTION_CONCEPTOS.ITEM("54").Cap1
                        lCOLLECTION_CONCEPTOS.ITEM("54A").Total = lCOLLECTION_CONCEPTOS.ITEM("54").Cap1
                    End If

                Else
                    lCOLLECTION_CONCEPTOS.ITEM("54").Total = lCOLLECTION_CONCEPTOS.ITEM("42").Total
                    lCOLLECTION_CONCEPTOS.ITEM("54A").Total = lCOLLECTION_CONCEPTOS.ITEM("42").Total
                End If

            Catch ex As Exception
                Windows.Forms.MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
            Finally

            End Try
        End Function
        ''' <summary>
        ''' Fund refund 54B is only set when captured, to Cap1 or to 0 if Cap1 is zero. When it is
        ''' not captured, its Total is left as it was.
        ''' </summary>
        Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               Optional ByVal mANUALES As CLS_COLLECTION_CONCEPTOS = Nothing)
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Try
                '************************************************************************************
                If mCONCEPTOS.ITEM("54B").Capturado Then
                    If mCONCEPTOS.ITEM("54B").Cap1 <> 0 Then
                        mCONCEPTOS.ITEM("54B").Total = mCONCEPTOS.ITEM("54B").Cap1
                    Else
                        mCONCEPTOS.ITEM("54B").Total = 0
                    End If
                End If

            Catch ex As Exception
                Windows.Forms.MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
            Finally

            End Try
        End Function
        ''' <summary>
        ''' Same rule as 54B, applied to the December fund concept 54C.
        ''' </summary>
        Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               Optional ByVal mANUALES As CLS_COLLECTION_CONCEPTOS = Nothing)
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Try
                '************************************************************************************
                If mCONCEPTOS.ITEM("54C").Capturado Then
                    If mCONCEPTOS.ITEM("54C").Cap1 <> 0 Then
                        mCONCEPTOS.ITEM("54C").Total = mCONCEPTOS.ITEM("54C").Cap1
                    Else
                        mCONCEPTOS.ITEM("54C").Total = 0
                    End If
                End If

            Catch ex As Exception
                Windows.Forms.MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
            Finally

            End Try
        End Function

        ''' <summary>
        ''' Alimony concept 55. When captured, it takes Cap1 even if Cap1 is zero, unlike the other
        ''' concepts here. Otherwise the amount comes from CLS_CONCEPTO.CalculaPensionAlimenticia,
        ''' fed with the current totals of PERC, 51, 51A and 52. So 52 must already be computed for
        ''' the social security deduction to be part of that input.
        ''' </summary>
        Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Try
                '************************************************************************************
                Dim lCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim lPERIODO As CLS_PERIODO
                Dim lTRABAJADOR As CLS_TRABAJADORc
                Dim ldPERCEPCIONES As Double
                lTRABAJADOR = mTRABAJADOR
                lCOLLECTION_CONCEPTOS = mCONCEPTOS
                lPERIODO = mPERIODO
                If lCOLLECTION_CONCEPTOS.ITEM("55").Capturado Then
                    lCOLLECTION_CONCEPTOS.ITEM("55").Total = lCOLLECTION_CONCEPTOS.ITEM("55").Cap1
                Else

                    ' Called on the same worker object just before the pension computation that
                    ' uses its company and worker keys.
                    lTRABAJADOR.LoadKardexBasico()
                    lCOLLECTION_CONCEPTOS.ITEM("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(lTRABAJADOR.ClaveCompania, lTRABAJADOR.Clave, lPERIODO.TipoNomina, lPERIODO.Clave, lCOLLECTION_CONCEPTOS.ITEM("PERC").Total, lCOLLECTION_CONCEPTOS.ITEM("51").Total,
                                                                                   lCOLLECTION_CONCEPTOS.ITEM("51A").Total, lCOLLECTION_CONCEPTOS.ITEM("52").Total, 0, 0, 0, 0, 0)

                End If

            Catch ex As Exception
                Windows.Forms.MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
            Finally

            End Try
        End Function
        ''' <summary>
        ''' Housing credit deduction into concept 56. A captured Cap1 wins, or 0 if Cap1 is zero.
        ''' Otherwise the formula depends on TipoCredito: types 1 and 4 use a percentage of the
        ''' integrated salary, type 2 a fixed monthly amount paid per day, and type 3 a multiple of
        ''' UMA or the minimum wage spread over the bimester. Any other type leaves 56 unchanged.
        ''' </summary>
        Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                Optional ByVal mANUALES As CLS_COLLECTION_CONCEPTOS = Nothing)
            Try
                '************************************************************************************
                Dim lCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim lPERIODO As CLS_PERIODO
                Dim lTRABAJADOR As CLS_TRABAJADORc
                Dim dValorUMAxX As Double
                Dim CARGAN As Integer
                Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim dINFONAVIT As Double
                Dim dDIAS_DEL_BIMESTRE As Integer
                Dim dFirst As Double
                Dim dTASA As Double = 0
                Dim dDiasFaltas As Integer = 0
                Dim dDiasIncapasidad As Integer = 0
                Dim dModificado As Boolean = False

                lTRABAJADOR = mTRABAJADOR
                lCOLLECTION_CONCEPTOS = mCONCEPTOS
                lPERIODO = mPERIODO

                mCOLLECTION_CONCEPTOS = mANUALES

                dDIAS_DEL_BIMESTRE = lPERIODO.Dias
                ' The period's Dias value is replaced by 15 here. The only later read is in the
                ' type 3 branch, which assigns this variable again from DiasBimestre_ first.
                dDIAS_DEL_BIMESTRE = 15

                dFirst = 0
                Dim dDiasInfonavit As Double
                Dim dDiasInfoAnt As Double

                ' CARGAN is the DVIG days rounded to a whole number using Math.Round's default
                ' rounding to even, so 7.5 becomes 8 and 6.5 becomes 6.
                dDiasInfonavit = Round(lCOLLECTION_CONCEPTOS.ITEM("DVIG").Total, 0)
                dDiasInfoAnt = lCOLLECTION_CONCEPTOS.ITEM("DVIG").Total - dDiasInfonavit
                CARGAN = CInt(dDiasInfonavit)
                ' dFirst counts the days from the credit start to the period end, both inclusive.
                ' For example, a start on the 10th and an end on the 15th gives 6.
                If lTRABAJADOR.FechaIniciaCredito >= lPERIODO.FechaInicial And lTRABAJADOR.FechaIniciaCredito <= lPERIODO.FechaFinal Then
                    dFirst = DateDiff(DateInterval.Day, lTRABAJADOR.FechaIniciaCredito, lPERIODO.FechaFinal) + 1
                End If

                If lCOLLECTION_CONCEPTOS.ITEM("56").Capturado Then
                    If lCOLLECTION_CONCEPTOS.ITEM("56").Cap1 <> 0 Then
                        lCOLLECTION_CONCEPTOS.ITEM("56").Total = lCOLLECTION_CONCEPTOS.ITEM("56").Cap1
                    Else
                        lCOLLECTION_CONCEPTOS.ITEM("56").Total = 0
                    End If
                Else
                    Dim vFAL As DataRow()
                    Dim bFAL As String
                    ' Each matching absence row of type F, S, P or X for this worker within the
                    ' cut-off dates counts as one day.
                    bFAL = "(cve146='" & lTRABAJADOR.Clave & "') and " _
                   & "(fha194>='" & Format(lPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' " _
                   & "and fha194<='" & Format(lPERIODO.FechaCorteFinal, "dd/MM/yyyy") _
                   & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                    vFAL = gdtFALTAS.Select(bFAL)
                    dDiasFaltas = vFAL.Length

                    Dim vINC As DataRow()
                    Dim bINC As String
                    bINC = "(CLAVE_TRABAJADOR = '" & lTRABAJADOR.Clave & "') and " _
                   & "(fecha>='" & Format(lPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' " _
                   & "and fecha<='" & Format(lPERIODO.FechaCorteFinal, "dd/MM/yyyy") _
                   & "')"
                    ' Each incapacity row for the worker within the cut-off dates likewise counts
                    ' as one day.
                    vINC = gdtINCAPACIDADES.Select(bINC)
                    dDiasIncapasidad = vINC.Length

                    ' A last movement of type A or R dated inside the period marks the worker as
                    ' modified. This only matters to the type 2 choice of days below.
                    If (lTRABAJADOR.UltimoMovimiento = "A" Or lTRABAJADOR.UltimoMovimiento = "R") And (lTRABAJADOR.FechaUltimoMov >= lPERIODO.FechaInicial And lTRABAJADOR.FechaUltimoMov <= lPERIODO.FechaFinal) Then
                        dModificado = True
                    End If

                    If lTRABAJADOR.TipoCredito = 1 Or lTRABAJADOR.TipoCredito = 4 Then
                        ' For credits granted on or before 30 January 1998, the rate comes from a
                        ' table selected by the integrated salary expressed as a multiple of
                        ' GetSalarioMinimo_. A row matches when its lower bound is below that
                        ' multiple and its upper bound is at least that multiple.
                        If lTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                            Dim dVSMGP As Double
                            dVSMGP = GetSalarioMinimo_(lTRABAJADOR, lPERIODO)
                            Dim drTASAS() As DataRow
                            Dim vsmgp As Double
                            vsmgp = lTRABAJADOR.SueldoIntegrado / dVSMGP
                            drTASAS = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vsmgp & " AND Rango_superior >= " & vsmgp)
                            If drTASAS.Length > 0 Then
                                ' A credit value of 20, 25 or 30 selects the matching table
                                ' column. Any other value is used directly as the rate. If no row
                                ' matches, dTASA stays 0 and the deduction is 0.
                                If lTRABAJADOR.ValorCredito = 20 Then
                                    dTASA = drTASAS(0)("20%")
                                ElseIf lTRABAJADOR.ValorCredito = 25 Then
                                    dTASA = drTASAS(0)("25%")
                                ElseIf lTRABAJADOR.ValorCredito = 30 Then
                                    dTASA = drTASAS(0)("30%")
                                Else
                                    dTASA = lTRABAJADOR.ValorCredito
                                End If
                            End If
                            ' The deduction is the rate percent of the integrated salary times
                            ' CARGAN plus DPEND, DVAC and DPXP days. For example, 20 × (300 × 15)
                            ' / 100 = 900.
                            lCOLLECTION_CONCEPTOS.ITEM("56").Total = dTASA * (lTRABAJADOR.SueldoIntegrado * (CARGAN + lCOLLECTION_CONCEPTOS.ITEM("DPEND").Total + lCOLLECTION_CONCEPTOS.ITEM("DVAC").Total + lCOLLECTION_CONCEPTOS.ITEM("DPXP").Total)) / 100

                        Else
                            ' For later grants, ValorCredito itself is the percentage applied to
                            ' the same salary and the same day count.
                            lCOLLECTION_CONCEPTOS.ITEM("56").Total = lTRABAJADOR.ValorCredito * (lTRABAJADOR.SueldoIntegrado * (CARGAN + lCOLLECTION_CONCEPTOS.ITEM("DPEND").Total + lCOLLECTION_CONCEPTOS.ITEM("DVAC").Total + lCOLLECTION_CONCEPTOS.ITEM("DPXP").Total)) / 100
                        End If
                    ElseIf lTRABAJADOR.TipoCredito = 2 Then
                        ' Type 2 charges ValorCredito / 30 per day, so 900 gives 30 a day. A clean
                        ' period, with no absences, no incapacities and no movement, pays CARGAN +
                        ' DPEND days. Otherwise DVAC and DPXP days are added too.
                        If lTRABAJADOR.FechaOtorgamiento < lPERIODO.FechaInicial Then
                            If dDiasFaltas = 0 And dDiasIncapasidad = 0 And Not dModificado Then
                                lCOLLECTION_CONCEPTOS.ITEM("56").Total = (lTRABAJADOR.ValorCredito / 30) * (CARGAN + lCOLLECTION_CONCEPTOS.ITEM("DPEND").Total)
                            Else
                                lCOLLECTION_CONCEPTOS.ITEM("56").Total = (lTRABAJADOR.ValorCredito / 30) * (CARGAN + lCOLLECTION_CONCEPTOS.ITEM("DPEND").Total + lCOLLECTION_CONCEPTOS.ITEM("DVAC").Total + lCOLLECTION_CONCEPTOS.ITEM("DPXP").Total)
                            End If
                        Else
                            ' The credit was granted on or after the period start. Only if its
                            ' start date falls inside the period are the days counted from that
                            ' start, less the absences and incapacities found from the start to
                            ' the cut-off end. Otherwise 56 is left unchanged.
                            If lTRABAJADOR.FechaIniciaCredito >= lPERIODO.FechaInicial And lTRABAJADOR.FechaIniciaCredito <= lPERIODO.FechaFinal Then
                                dFirst = DateDiff(DateInterval.Day, lTRABAJADOR.FechaIniciaCredito, lPERIODO.FechaFinal) + 1
                                dDiasFaltas = 0
                                dDiasIncapasidad = 0
                                bFAL = "(cve146='" & lTRABAJADOR.Clave & "') and " _
                               & "(fha194>='" & Format(lTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' " _
                               & "and fha194<='" & Format(lPERIODO.FechaCorteFinal, "dd/MM/yyyy") _
                               & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                                vFAL = gdtFALTAS.Select(bFAL)
                                dDiasFaltas = vFAL.Length

                                bINC = "(CLAVE_TRABAJADOR = '" & lTRABAJADOR.Clave & "') and " _
                               & "(fecha>='" & Format(lTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' " _
                               & "and fecha<='" & Format(lPERIODO.FechaCorteFinal, "dd/MM/yyyy") _
                               & "')"
                                vINC = gdtINCAPACIDADES.Select(bINC)
                                dDiasIncapasidad = vINC.Length

                                ' For example, 6 days since the credit start, with 1 absence and
                                ' no incapacity, leaves 5 days, giving 5 × 30 = 150 for a value of
                                ' 900.
                                dFirst = dFirst - (dDiasIncapasidad + dDiasFaltas)

                                lCOLLECTION_CONCEPTOS.ITEM("56").Total = (lTRABAJADOR.ValorCredito / 30) * (dFirst)
                            End If
                        End If
                    ElseIf lTRABAJADOR.TipoCredito = 3 Then
                        ' Type 3: the daily base is UMA when Aplica_Uma is "SI" and the minimum
                        ' wage otherwise. ValorCredito × base × 2 is divided by the bimester's
                        ' days. For example, 10 × 100 × 2 / 61 ≈ 32.79 per day, which is then
                        ' multiplied by the same day count as types 1 and 4.
                        dValorUMAxX = IIf(lTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        dDIAS_DEL_BIMESTRE = DiasBimestre_(lPERIODO.FechaInicial)
                        dINFONAVIT = ((dValorUMAxX * lTRABAJADOR.ValorCredito * 2) / dDIAS_DEL_BIMESTRE)
                        lCOLLECTION_CONCEPTOS.ITEM("56").Total = dINFONAVIT * (CARGAN + lCOLLECTION_CONCEPTOS.ITEM("DPEND").Total + lCOLLECTION_CONCEPTOS.ITEM("DVAC").Total + lCOLLECTION_CONCEPTOS.ITEM("DPXP").Total)
                    End If
                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
            Finally

            End Try
        End Function
        ''' <summary>
        ''' Housing adjustment 56A takes the first nonzero of Cap1, Cap2 and Cap3 without checking
        ''' Capturado. When all three are zero, its Total keeps whatever value it already had.
        ''' </summary>
        Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Try
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                Dim lCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                lCOLLECTION_CONCEPTOS = mCONCEPTOS
                If Not lCOLLECTION_CONCEPTOS.ITEM("56A").Cap1 = 0 Then
                    lCOLLECTION_CONCEPTOS.ITEM("56A").Total = lCOLLECTION_CONCEPTOS.ITEM("56A").Cap1
                ElseIf Not lCOLLECTION_CONCEPTOS.ITEM("56A").Cap2 = 0 Then
                    lCOLLECTION_CONCEPTOS.ITEM("56A").Total = lCOLLECTION_CONCEPTOS.ITEM("56A").Cap2
                ElseIf Not lCOLLECTION_CONCEPTOS.ITEM("56A").Cap3 = 0 Then
                    lCOLLECTION_CONCEPTOS.ITEM("56A").Total = lCOLLECTION_CONCEPTOS.ITEM("56A").Cap3
                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
            Finally

            End Try
        End Function


    End Class
End Namespace
