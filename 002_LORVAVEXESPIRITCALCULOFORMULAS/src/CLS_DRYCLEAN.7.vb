' Computes one worker's pay-period tax concepts in four interchangeable, overridable variants,
' each writing Totals into the CONCEPTOS collection it receives. Every variant derives a monthly
' taxable base from PGR1, runs it through the bracket lookups of CLS_TABLAS_IMPUESTOS and stores
' the tax in IMP1 and the credit in CRED. Each then puts IMP1 minus CRED into either 51 (positive)
' or 51A (negative). Three variants read month-to-date amounts from ANUALES (AcumuladoMensual) and
' period position from PERIODO; the fixed-day variant reads none of these and uses the global
' gPARAMS02.DiasProyecta instead. In all of them, captured values (Capturado, Cap1 to Cap3) are
' applied after the computed ones, so a manual entry overrides the calculation. Each method stands
' alone, needs no particular call order, and catches its own exceptions.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.PROPIEDADES
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_DRYCLEAN
	Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region " ISPT "

    ''' <summary>
    ''' Proyecta el ISPT
    ''' PARA FINIQUITOS, AGUINALDOS, PTU, S7M
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Any exception is shown in a MessageBox with the method name and the worker's Clave and
        ' is not rethrown, so Totals written before the failure stay as they are. The only worker
        ' member read through the With block is SueldoDiario.
        Try

            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim SemanasMesProyecta As Integer
                SemanasMesProyecta = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1

                Dim DiasImpuestos, DiasImpuestosTot As Integer
                ' DiasImpuestos holds the current period's DVIG, SEPD and DVAC days.
                ' DiasImpuestosTot adds the month-to-date accumulation of the same three concepts.
                DiasImpuestos = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total
                DiasImpuestosTot = DiasImpuestos + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual

                Dim DiasPeriodo As Integer
                If SemanasMesProyecta <= 0 Then SemanasMesProyecta = 1
                ' For any TipoNomina other than "6", the period length comes from Categoria: 7 for
                ' SEMANAL and 15 for anything else. For "6" it is the current period's day count.
                If PERIODO.TipoNomina.ToString.Trim <> "6" Then
                    DiasPeriodo = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
                Else
                    DiasPeriodo = DiasImpuestos
                End If

                Dim DiasProyectaMes, DiasBaseMes As Integer
                ' Gives the days still to be projected: 0 at month end, otherwise the remaining
                ' periods minus the current one, whose pay is already in PGR1.Total. Weekly with 3
                ' periods left gives 21 - 7 = 14.
                DiasProyectaMes = IIf(PERIODO.IsMesFin, 0, SemanasMesProyecta * DiasPeriodo)
                If DiasProyectaMes > 0 Then DiasProyectaMes = DiasProyectaMes - DiasPeriodo
                ' DiasBaseMes always uses 7 or 15 from Categoria, even for TipoNomina "6". For
                ' example, 4 weekly sequences give 28.
                DiasBaseMes = PERIODO.SecuenciasMes * IIf(PERIODO.Categoria = "SEMANAL", 7, 15)

                'Impuestos
                Dim BaseMES As Double
                ' A captured PGR1 replaces the whole monthly base with Cap1 alone, skipping both
                ' the accumulated pay and the projection.
                If CONCEPTOS("PGR1").Capturado Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    BaseMES = CONCEPTOS("PGR1").Total
                Else
                    ' The monthly base is current PGR1, plus PGR1 already paid this month, plus
                    ' SueldoDiario times the projected days. For example, 3000 + 3000 + 300 * 14 =
                    ' 10200.
                    BaseMES = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual + (.SueldoDiario * DiasProyectaMes)
                End If
                ' The gate tests the current period's PGR1.Total, not BaseMES. A period with no
                ' current pay therefore zeroes IMP1, CRED and SUBS even when earlier periods of
                ' the month had pay.
                If CONCEPTOS("PGR1").Total > 0 Then
                    ' The bracket chosen for BaseMES supplies LimiteInferior, CuotaFija and
                    ' Excedente (a percentage) from TI113, and the credit amount from TI115's
                    ' CuotaFija.
                    Dim TI113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMES)
                    Dim TI114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseMES)
                    Dim TI115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMES)

                    Dim LimiteInferiorIMP As Double
                    Dim CuotaFijaIMP As Double
                    Dim TasaSobreExcedente As Double
                    Dim ImpuestoSobreExcedente As Double
                    Dim ImpuestosDeterminados As Double
                    Dim creditoPotencial As Double

                    ' A captured IMP1 takes Cap1 only; Cap2 and Cap3 are not consulted here.
                    If CONCEPTOS("IMP1").Capturado Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    Else
                        LimiteInferiorIMP = TI113.LimiteInferior
                        CuotaFijaIMP = TI113.CuotaFija
                        TasaSobreExcedente = TI113.Excedente / 100
                        ' Tax is (base - LimiteInferior) * Excedente / 100 + CuotaFija, less the
                        ' IMP1 already charged this month. For example, base 10200, limit 8000 and
                        ' 20 give 440; adding CuotaFija 500 gives 940, and 300 accumulated leaves
                        ' 640.
                        ImpuestoSobreExcedente = (BaseMES - LimiteInferiorIMP) * TasaSobreExcedente
                        ImpuestosDeterminados = ImpuestoSobreExcedente + CuotaFijaIMP
                        CONCEPTOS("IMP1").Total = ImpuestosDeterminados - ANUALES("IMP1").AcumuladoMensual
                    End If
                    If CONCEPTOS("CRED").Capturado Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                    Else
                        ' The credit is the month's TI115 CuotaFija less the CRED already granted
                        ' this month, so the period receives only what remains of the monthly
                        ' credit.
                        creditoPotencial = TI115.CuotaFija
                        CONCEPTOS("CRED").Total = creditoPotencial - ANUALES("CRED").AcumuladoMensual
                    End If
                Else
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0
                    CONCEPTOS("SUBS").Total = 0
                End If

                'DETERMINACION FINAL DEL IMPUESTO
                Dim ISPT51 As Double
                ' A positive difference goes to 51 and clears 51A; a negative one goes to 51A and
                ' clears 51. A difference of exactly zero runs neither branch, so both keep
                ' whatever Total they already held.
                ISPT51 = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
                If ISPT51 > 0 Then
                    If Not (PERIODO.IsMesFin) Then
                        CONCEPTOS("51").Total = ISPT51 - ANUALES("51A").AcumuladoMensual
                    Else
                        ' At month end the amount, less the 51A accumulated this month, is
                        ' prorated by the month's days net of DAUS over DiasBaseMes. For example,
                        ' 640 / 28 * (28 - 2) ≈ 594.29.
                        CONCEPTOS("51").Total = (ISPT51 - ANUALES("51A").AcumuladoMensual) / DiasBaseMes * (DiasImpuestosTot - CONCEPTOS("DAUS").Total)
                    End If
                    CONCEPTOS("51A").Total = 0
                ElseIf ISPT51 < 0 Then
                    If Not (PERIODO.IsMesFin) Then
                        If PERIODO.TipoNomina.ToString.Trim <> "6" Then
                            CONCEPTOS("51A").Total = ISPT51
                        Else
                            ' For TipoNomina "6" outside month end, the negative amount is scaled
                            ' by the share of current days not in DAUS. For example, -120 / 10 *
                            ' (10 - 2) = -96.
                            CONCEPTOS("51A").Total = ISPT51 / DiasImpuestos * (DiasImpuestos - CONCEPTOS("DAUS").Total)
                        End If
                    Else
                        CONCEPTOS("51A").Total = ISPT51 / DiasBaseMes * (DiasImpuestosTot - CONCEPTOS("DAUS").Total)
                    End If
                    CONCEPTOS("51").Total = 0
                End If

                ' The first nonzero of Cap1, Cap2 and Cap3 replaces 51, and 51A is cleared even
                ' when all three are zero. Because the 51A block runs afterwards, a captured 51A
                ' wins when both are captured.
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

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Nuevo ISPT proyectado para DRYCLEAN
    ''' Ultima revision: 04 de Diciembre de 2014
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Builds the same projected monthly base as d_51_ISPT_Proyecta. Outside month end,
        ' however, IMP1 and CRED become the current period's day share of the monthly amounts, and
        ' at month end only a negative result is prorated. Exceptions are shown in a MessageBox
        ' with the worker's Clave and not rethrown.
        Try

            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim DiasProyecta As Double
                Dim DiasProyecta2 As Double
                Dim SemanasMesProyecta As Double
                ' Same remaining-period count as in d_51_ISPT_Proyecta, held as Double and raised
                ' to 1 when zero or negative.
                SemanasMesProyecta = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1

                'Numero de dias del periodo
                Dim DiasPeriodo As Integer
                If SemanasMesProyecta <= 0 Then SemanasMesProyecta = 1
                ' Period length here depends only on Categoria; this method has no TipoNomina "6"
                ' case.
                DiasPeriodo = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)

                'Dias a considerar en la proyeccion
                DiasProyecta = IIf(PERIODO.IsMesFin, 0, SemanasMesProyecta * DiasPeriodo)
                ' DiasProyecta excludes the current period because that pay is added into the
                ' base. DiasProyecta2 at the next step includes it because it divides the monthly
                ' tax across the remaining periods. With 3 weekly periods left these are 14 and
                ' 21.
                If DiasProyecta > 0 Then DiasProyecta = DiasProyecta - DiasPeriodo
                'Dias a proyectar en la tabla de subsidios
                DiasProyecta2 = IIf(PERIODO.IsMesFin, 0, SemanasMesProyecta * DiasPeriodo)

                'Numero maximo de dias posibles. 4 semanas o 2 Q
                Dim DiasMes As Integer
                ' Gives the month's total days, for example 4 weekly periods give 28 and 2
                ' quincenal periods give 30; it is used only to prorate a negative 51A at month
                ' end.
                DiasMes = PERIODO.SecuenciasMes * DiasPeriodo

                'Calcular dias laborados
                Dim DiasImpuestos As Double
                Dim DiasImpuestosTot As Integer
                DiasImpuestos = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total
                ' DiasImpuestos is Double here while DiasImpuestosTot is Integer, so the sum is
                ' converted on assignment.
                DiasImpuestosTot = DiasImpuestos + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual

                Dim BaseMES As Double
                If CONCEPTOS("PGR1").Capturado Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    BaseMES = CONCEPTOS("PGR1").Total
                Else
                    ' The base is built as in the first method; a captured PGR1 again uses only
                    ' Cap1.
                    BaseMES = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual + (.SueldoDiario * DiasProyecta)
                End If

                'Impuestos
                If CONCEPTOS("PGR1").Total > 0 Then
                    Dim TI113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMES)
                    Dim TI114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseMES)
                    Dim TI115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMES)

                    Dim LimiteInferiorIMP As Double
                    Dim CuotaFijaIMP As Double
                    Dim TasaSobreExcedente As Double
                    Dim ImpuestoSobreExcedente As Double
                    Dim ImpuestosDeterminados As Double
                    Dim creditoPotencial As Double

                    If CONCEPTOS("IMP1").Capturado Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    Else
                        LimiteInferiorIMP = TI113.LimiteInferior
                        CuotaFijaIMP = TI113.CuotaFija
                        TasaSobreExcedente = TI113.Excedente / 100
                        ImpuestoSobreExcedente = (BaseMES - LimiteInferiorIMP) * TasaSobreExcedente
                        ImpuestosDeterminados = ImpuestoSobreExcedente + CuotaFijaIMP
                        ' IMP1 is computed only for SEMANAL and QUINCENAL; any other Categoria
                        ' leaves IMP1.Total at its prior value. Every guard tests DiasImpuestosTot
                        ' + DiasImpuestos, which is zero only when the month has no such days at
                        ' all.
                        If PERIODO.Categoria = "SEMANAL" Then
                            If PERIODO.IsMesFin Then
                                If DiasImpuestosTot + DiasImpuestos = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    CONCEPTOS("IMP1").Total = ImpuestosDeterminados - ANUALES("IMP1").AcumuladoMensual
                                End If
                            Else
                                If DiasImpuestosTot + DiasImpuestos = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    ' Weekly, outside month end: the remaining monthly tax is
                                    ' spread over DiasProyecta2 and charged for the current days.
                                    ' For example, (940 - 300) / 21 * 7 ≈ 213.33. DiasProyecta2 is
                                    ' at least one period's days here because month end is
                                    ' excluded.
                                    CONCEPTOS("IMP1").Total = ((ImpuestosDeterminados - ANUALES("IMP1").AcumuladoMensual) / DiasProyecta2 * DiasImpuestos)
                                End If
                            End If
                        End If
                        If PERIODO.Categoria = "QUINCENAL" Then
                            If PERIODO.IsMesFin Then
                                If DiasImpuestosTot + DiasImpuestos = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    CONCEPTOS("IMP1").Total = ImpuestosDeterminados - ANUALES("IMP1").AcumuladoMensual
                                End If
                            Else
                                If DiasImpuestosTot + DiasImpuestos = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    ' Quincenal, outside month end: accumulated IMP1 is not
                                    ' subtracted. With 2 periods left, 940 / 30 * 15 = 470.
                                    CONCEPTOS("IMP1").Total = (ImpuestosDeterminados / DiasProyecta2 * DiasImpuestos)
                                End If
                            End If
                        End If
                    End If
                    If CONCEPTOS("CRED").Capturado Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                    Else
                        creditoPotencial = TI115.CuotaFija
                        ' When the table credit is zero or negative, CRED reverses the credit
                        ' already granted this month: an accumulation of 150 gives -150, otherwise
                        ' CRED is 0.
                        If creditoPotencial > 0 Then
                            If PERIODO.Categoria = "SEMANAL" Then
                                If PERIODO.IsMesFin Then
                                    If DiasImpuestosTot + DiasImpuestos = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        CONCEPTOS("CRED").Total = creditoPotencial - ANUALES("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If DiasImpuestosTot + DiasImpuestos = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        ' The weekly credit follows the IMP1 proration with
                                        ' accumulated CRED subtracted. The quincenal case at 276
                                        ' prorates the full table credit without subtracting.
                                        CONCEPTOS("CRED").Total = ((creditoPotencial - ANUALES("CRED").AcumuladoMensual) / DiasProyecta2 * DiasImpuestos)
                                    End If
                                End If
                            End If

                            If PERIODO.Categoria = "QUINCENAL" Then
                                If PERIODO.IsMesFin Then
                                    If DiasImpuestosTot + DiasImpuestos = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        CONCEPTOS("CRED").Total = creditoPotencial - ANUALES("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If DiasImpuestosTot + DiasImpuestos = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        CONCEPTOS("CRED").Total = (creditoPotencial / DiasProyecta2 * DiasImpuestos)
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

                'DETERMINACION FINAL DEL IMPUESTO
                Dim ISPT51 As Double
                ' A net of exactly zero matches neither branch below and leaves 51 and 51A
                ' unchanged.
                ISPT51 = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

                If ISPT51 > 0 Then
                    CONCEPTOS("51").Total = ISPT51
                    CONCEPTOS("51A").Total = 0
                ElseIf ISPT51 < 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = ISPT51
                End If

                'Si no es mes fin, el 51 y el 51A es 0
                If Not (PERIODO.IsMesFin) And CONCEPTOS("51A").Total <> 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = 0
                    CONCEPTOS("CRED").Total = CONCEPTOS("IMP1").Total
                End If
                'Si es mes fin
                If PERIODO.IsMesFin And CONCEPTOS("51A").Total < 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Total / DiasMes * (ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + DiasImpuestos)
                End If

                ' Captured overrides follow the same rules as in the first method; a captured 51A
                ' wins over a captured 51.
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

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Nuevo ISPT proyectado para DRYCLEAN
    ''' Dias fijos SIEMPRE
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Taxes the period on a fixed-day basis: PGR1 is scaled up to gPARAMS02.DiasProyecta days,
        ' taxed with the monthly tables, and the tax and credit are scaled back to the period's
        ' days. ANUALES and the period sequence fields are not read. Exceptions are shown in a
        ' MessageBox with the worker's Clave and not rethrown.
        Try

            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' DiasBaseMes comes from a global parameter rather than the period, so every
                ' worker is scaled to the same day count.
                Dim DiasBaseMes As Double = gPARAMS02.DiasProyecta
                ' Taxed days are the sum of six day concepts less DAUS, so the result can be zero
                ' or negative.
                Dim DiasImpuestos As Double = (CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + _
                                               CONCEPTOS("DIASC").Total + CONCEPTOS("SEPD").Total + _
                                               CONCEPTOS("DFXV").Total) - CONCEPTOS("DAUS").Total

                If CONCEPTOS("PGR1").Total > 0 Then
                    ' Scales the period's pay to a fixed month: with DiasBaseMes 30, 3500 / 7 * 30
                    ' = 15000. IIf evaluates both operands, but Double division by a zero
                    ' DiasImpuestos does not throw, and 0 is the value chosen.
                    Dim baseIMSS As Double = IIf(DiasImpuestos > 0, (CONCEPTOS("PGR1").Total / DiasImpuestos * DiasBaseMes), 0)

                    ' The caps are read without checking Capturado. The first nonzero of Cap1,
                    ' Cap2 and Cap3 becomes both PGR1 and the base, used unscaled as a monthly
                    ' amount.
                    If CONCEPTOS("PGR1").Cap1 <> 0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                        baseIMSS = CONCEPTOS("PGR1").Total
                    ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                        baseIMSS = CONCEPTOS("PGR1").Total
                    ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                        baseIMSS = CONCEPTOS("PGR1").Total
                    End If

                    Dim TI113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseIMSS)
                    Dim TI114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseIMSS)
                    Dim TI115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseIMSS)

                    Dim LimiteInferiorIMP As Double = TI113.LimiteInferior
                    Dim CuotaFijaIMP As Double = TI113.CuotaFija
                    Dim TasaSobreExcedente As Double = TI113.Excedente / 100
                    Dim ImpuestoSobreExcedente As Double = (baseIMSS - LimiteInferiorIMP) * TasaSobreExcedente
                    Dim isptMes As Double = ImpuestoSobreExcedente + CuotaFijaIMP
                    ' Scales the monthly tax back to the period's days: a monthly 1800 becomes
                    ' 1800 / 30 * 7 = 420. This also applies when the base came from a captured
                    ' PGR1.
                    isptMes = isptMes / DiasBaseMes * DiasImpuestos
                    CONCEPTOS("IMP1").Total = isptMes

                    'Asignar impuestos
                    If CONCEPTOS("IMP1").Capturado Then
                        If CONCEPTOS("IMP1").Cap1 <> 0 Then
                            CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                        ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                            CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                        ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                            CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                        End If
                    End If

                    'Subsidio Mensual , entonces eliminaremos cualquier subsidio diario
                    CONCEPTOS("SUBS").Total = 0

                    'Tabla TI115 Credito Mensual
                    Dim creditoPotencial, efectoMensual As Double
                    ' The credit is prorated the same way: CuotaFija 300 gives 300 / 30 * 7 = 70.
                    creditoPotencial = TI115.CuotaFija
                    efectoMensual = creditoPotencial / DiasBaseMes * DiasImpuestos
                    CONCEPTOS("CRED").Total = efectoMensual

                    ' CRED caps are applied whenever one is nonzero, with no Capturado check.
                    If CONCEPTOS("CRED").Cap1 <> 0 Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                    ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
                    ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
                    End If
                Else
                    'Si no cotiza en IMSS, no genera impuestos
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("SUBS").Total = 0
                    CONCEPTOS("CRED").Total = 0
                End If

                'DETERMINACION FINAL DEL IMPUESTO
                Dim ISPT51 As Double = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)
                ' SUBS is always zero by this point, so the net is IMP1 minus CRED. A net of
                ' exactly zero leaves 51 and 51A as they were.
                If ISPT51 > 0 Then
                    CONCEPTOS("51").Total = ISPT51
                    CONCEPTOS("51A").Total = 0
                ElseIf ISPT51 < 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = ISPT51
                End If
                ' Unlike the other methods, this clears the opposite concept before applying caps;
                ' a captured 51A still wins when both are captured.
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
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Nuevo ISPT proyectado para DRYCLEAN
    ''' Inversamente proporcional
    ''' Ultima revision: 04 de Diciembre de 2014
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Charges the period with the difference between two tax calculations. Outside month end
        ' the charge is the tax on the projected month minus the tax on pay earned so far. At
        ' month end it is the projected month's tax minus what was already charged. Exceptions are
        ' shown in a MessageBox with the worker's Clave and not rethrown.
        Try

            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim SemanasMesProyecta As Integer
                SemanasMesProyecta = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1

                Dim DiasImpuestos, DiasImpuestosTot, DiasAhoraTot As Integer
                DiasImpuestos = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total
                DiasImpuestosTot = DiasImpuestos + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual
                ' DiasAhoraTot holds only the month-to-date DVIG, SEPD and DVAC days. It is zero
                ' when no earlier period this month recorded any, and it controls the proration at
                ' 577.
                DiasAhoraTot = ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual


                If SemanasMesProyecta <= 0 Then SemanasMesProyecta = 1
                Dim DiasPeriodo As Integer
                DiasPeriodo = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)

                Dim DiasProyecta, DiasBaseMes As Integer
                ' Projected days are computed as in the first method, for example 14 with 3 weekly
                ' periods left and 0 at month end. DiasBaseMes is SecuenciasMes times the period
                ' length, for example 28.
                DiasProyecta = IIf(PERIODO.IsMesFin, 0, SemanasMesProyecta * DiasPeriodo)
                If DiasProyecta > 0 Then DiasProyecta = DiasProyecta - DiasPeriodo
                DiasBaseMes = PERIODO.SecuenciasMes * DiasPeriodo

                Dim BaseMES, BaseMATE As Double
                Dim baseAhoraMES As Boolean
                ' BaseMES includes the projected SueldoDiario days, while BaseMATE holds only
                ' current plus accumulated pay. A captured PGR1 plays no part in either base.
                BaseMES = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual + (.SueldoDiario * DiasProyecta)
                BaseMATE = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual
                baseAhoraMES = False

                'Impuestos
                If CONCEPTOS("PGR1").Total > 0 Then

                    Dim TI113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMES)
                    Dim TI114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseMES)
                    Dim TI115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMES)

                    Dim LimiteInferiorIMP As Double = TI113.LimiteInferior
                    Dim CuotaFijaIMP As Double = TI113.CuotaFija
                    Dim TasaSobreExcedente As Double = TI113.Excedente / 100
                    Dim ImpuestoSobreExcedente As Double = (BaseMES - LimiteInferiorIMP) * TasaSobreExcedente
                    Dim ImpuestosDeterminados As Double = ImpuestoSobreExcedente + CuotaFijaIMP
                    Dim creditoPotencial As Double = TI115.CuotaFija

                    ' baseAhoraMES records whether the projected month's tax exceeds its credit;
                    ' it is consulted only for a negative result at month end.
                    Dim efectoAhora As Double = ImpuestosDeterminados - creditoPotencial
                    Dim efectoPasado As Double = ANUALES("IMP1").AcumuladoMensual - ANUALES("CRED").AcumuladoMensual
                    If efectoAhora > 0 Then
                        baseAhoraMES = True
                    End If

                    If Not (PERIODO.IsMesFin) Then

                        'Impuesto a proyectar en la nomina normal
                        TI113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMATE)
                        TI114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseMATE)
                        TI115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMATE)
                        Dim LimiteInferiorIMPMATE As Double = TI113.LimiteInferior
                        Dim CuotaFijaIMPMATE As Double = TI113.CuotaFija
                        Dim TasaSobreExcedenteMATE As Double = TI113.Excedente / 100
                        Dim ImpuestoSobreExcedenteMATE As Double = (BaseMATE - LimiteInferiorIMPMATE) * TasaSobreExcedenteMATE
                        Dim ImpuestosDeterminadosMATE As Double = ImpuestoSobreExcedenteMATE + CuotaFijaIMPMATE
                        Dim creditoPotencialMATE As Double = TI115.CuotaFija

                        'Los que estan en la proyeccion menos los que ya llevan pagado el mes
                        Dim isptMesToPAY As Double = ImpuestosDeterminados - ImpuestosDeterminadosMATE
                        Dim creditoToPAY As Double = creditoPotencial - creditoPotencialMATE

                        'Asignar impuestos
                        CONCEPTOS("IMP1").Total = isptMesToPAY
                        CONCEPTOS("CRED").Total = creditoToPAY
                    Else

                        ' At month end DiasProyecta is 0, so BaseMES equals BaseMATE, and the
                        ' month's tax and credit are charged less what was already accumulated.
                        Dim isptMesToPAY As Double = ImpuestosDeterminados - ANUALES("IMP1").AcumuladoMensual
                        Dim creditoToPAY As Double = creditoPotencial - ANUALES("CRED").AcumuladoMensual
                        CONCEPTOS("IMP1").Total = isptMesToPAY
                        CONCEPTOS("CRED").Total = creditoToPAY

                    End If

                    'Subsidio Mensual , entonces eliminaremos cualquier subsidio diario
                    CONCEPTOS("SUBS").Total = 0
                    ' A captured IMP1 takes its first nonzero cap. CRED caps below are applied
                    ' without a Capturado check.
                    If CONCEPTOS("IMP1").Capturado Then
                        If CONCEPTOS("IMP1").Cap1 <> 0 Then
                            CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                        ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                            CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                        ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                            CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                        End If
                    End If
                    If CONCEPTOS("CRED").Cap1 <> 0 Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                    ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
                    ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
                    End If

                Else
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0
                    CONCEPTOS("SUBS").Total = 0
                End If

                'Si no ha emitido dias hasta el momento, setear el d15 a los d-ausentismos
                If DiasAhoraTot = 0 Then
                    ' When no earlier days are recorded this month, IMP1 and CRED are reduced to
                    ' the current days' share. For example, 740 / 28 * 7 ≈ 185.
                    CONCEPTOS("IMP1").Total = (CONCEPTOS("IMP1").Total / DiasBaseMes * DiasImpuestos)
                    CONCEPTOS("CRED").Total = (CONCEPTOS("CRED").Total / DiasBaseMes * DiasImpuestos)
                End If

                'DETERMINACION FINAL DEL IMPUESTO
                Dim ISPT51 As Double = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
                ' A positive result outside month end is assigned as is. At month end with a
                ' TipoNomina other than "6", accumulated 51A is subtracted unless both accumulated
                ' 51 and 51A are nonzero; for "6" the result is prorated by DiasImpuestos over
                ' DiasBaseMes. A result of exactly zero runs neither branch.
                If ISPT51 > 0 Then
                    If PERIODO.IsMesFin Then
                        If PERIODO.TipoNomina.ToString.Trim <> "6" Then
                            'Desacumular lo que se ha pagado anteriormente
                            If ANUALES("51").AcumuladoMensual <> 0 And ANUALES("51A").AcumuladoMensual <> 0 Then
                                ISPT51 = ISPT51
                            Else
                                ISPT51 = ISPT51 - ANUALES("51A").AcumuladoMensual
                            End If
                        Else
                            'Dar proporcion de los dias de vacaciones
                            'si la persona tiene vacaciones !!
                            ISPT51 = ISPT51 / DiasBaseMes * DiasImpuestos
                        End If
                    End If
                    'Asignar el total del ISPT51
                    CONCEPTOS("51").Total = ISPT51
                    CONCEPTOS("51A").Total = 0
                ElseIf ISPT51 < 0 Then
                    ' A negative result at month end is kept when baseAhoraMES is true, or
                    ' prorated for "6". When baseAhoraMES is false, accumulated 51 is subtracted,
                    ' except for a non-"6" payroll with both accumulations nonzero; "6" subtracts
                    ' and then prorates. Outside month end the result is assigned unchanged.
                    If PERIODO.IsMesFin Then
                        If baseAhoraMES Then
                            If PERIODO.TipoNomina.ToString.Trim <> "6" Then
                                ISPT51 = ISPT51
                            Else
                                ISPT51 = ISPT51 / DiasBaseMes * DiasImpuestos
                            End If
                        Else
                            If PERIODO.TipoNomina.ToString.Trim <> "6" Then
                                'Desacumular lo que se ha pagado anteriormente
                                If ANUALES("51").AcumuladoMensual <> 0 And ANUALES("51A").AcumuladoMensual <> 0 Then
                                    ISPT51 = ISPT51
                                Else
                                    ISPT51 = ISPT51 - ANUALES("51").AcumuladoMensual
                                End If
                            Else
                                'Desacumular lo que se ha pagado anteriormente
                                ISPT51 = ISPT51 - ANUALES("51").AcumuladoMensual
                                'Dar proporcion de los dias de vacaciones
                                'si la persona tiene vacaciones !!
                                ISPT51 = ISPT51 / DiasBaseMes * DiasImpuestos
                            End If
                        End If
                    End If
                    'Asignar el total del ISPT51
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = ISPT51
                End If

                'Si modifica el 51, entonces anular el 51A
                If CONCEPTOS("51").Capturado Then
                    ' A captured 51 takes its first nonzero cap and clears 51A. The block that
                    ' follows does the reverse, so a captured 51A wins when both are captured.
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

                ' These lines run after 51 and 51A are final, so they change only the reported
                ' IMP1 and CRED. They reset each to Cap1, replacing any Cap2 or Cap3 choice and
                ' the proration at 577.
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                End If
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

End Class
