' Computes a set of earnings lines for one worker in a payroll run by reading and writing entries
' of a shared concept collection keyed by code strings such as "41A" or "42". Most methods follow
' one pattern: when an entry is marked Capturado its Total comes from the entered Cap1/Cap2/Cap3
' values, otherwise it is derived from worker data, period data, saldos or other entries' totals,
' and then Exento and Gravado are set. Several methods add their Total into a running accumulator
' entry ("PGR1", or "PSGR" for the savings fund) with +=, so calling one twice for the same worker
' counts its amount twice. Some methods read values that others write, and 44Z sums 44, 44A and 28
' and then zeroes them, so the order of calls matters. Each method catches its own exceptions and
' shows them in a message box, leaving any writes made before the failure in place.
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_504 : Implements I_FORMULARIO
#Region "PERCEPCIONES"

    ''' <summary>
    ''' Attendance premium 41A. A captured entry takes Cap2 when it is nonzero, otherwise Cap1. For
    ''' company "012" in a period flagged IsMesFin, a fixed amount chosen by position code is added
    ''' on top. The result is copied into 53E, added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' When the entry is not captured, Total keeps whatever value it held on entry, and
                ' the position bonuses below are added to that value.
                If .Item("41A").Capturado Then
                    If Not .Item("41A").Cap2 = 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' The position code is the three characters starting at the fifth character of the
                ' trimmed ClavePuesto. For example, "ABCD605X" yields "605" and adds 100. The
                ' three code groups do not overlap, so at most one bonus applies. A key shorter
                ' than five characters gives an empty string, and no bonus applies.
                If TRABAJADOR.ClaveCompania.Trim = "012" And PERIODO.IsMesFin Then
                    If Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or _
                        Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or _
                        Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If
                ' 53E is overwritten, not accumulated, so it always mirrors the final 41A amount,
                ' including the position bonus.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0.0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Perfect-attendance premium 41B. A captured entry takes Cap1. Otherwise, only company "005"
    ''' with branch "005" copies 40B's Cap1 (the entered value, not 40B's Total). Other workers keep
    ''' their prior Total, which is still added to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0.0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance premium 41C, which also writes the same amount into 40B as a fully taxable entry,
    ''' overwriting whatever 40B held.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                'PREMIO ASISTENCIA 05 -18
                If .Item("41C").Capturado Then
                    ' The captured Cap1 is multiplied by the daily salary. For example, Cap1 = 2
                    ' and SueldoDiario = 300 give 600.
                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' The automatic premium applies only to company "002", CategoriaFactor "S",
                    ' worker type SNA or SPA, and department 304 or 1022. It pays one day's salary
                    ' and is cancelled by any difference between DAUS and DIASO or any nonzero
                    ' DIASR.
                    If TRABAJADOR.ClaveCompania.Trim = "002" And TRABAJADOR.CategoriaFactor = "S" And (TRABAJADOR.TipoTrabajador.Trim = "SNA" Or TRABAJADOR.TipoTrabajador.Trim = "SPA") And (TRABAJADOR.ClaveDepartamento.Trim = "304" Or TRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = TRABAJADOR.SueldoDiario
                        Dim DiasFaltasFinSemana As Double
                        DiasFaltasFinSemana = .Item("DAUS").Total - .Item("DIASO").Total

                        ' For example, DAUS 2 and DIASO 2 with DIASR 0 keep the premium. DAUS 3
                        ' and DIASO 2 leave a difference of 1, which sets it to zero.
                        If DiasFaltasFinSemana <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If

                        ' 40B is written only for eligible workers. For everyone else in the
                        ' non-captured path, 40B is left untouched.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                ' Only 41C is added to PGR1 here. The 40B copy is not accumulated by this method.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0.0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity premium 41D: a captured Cap1 becomes Total. The amount is added to PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0.0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sales productivity 41E: same handling as 41D. A captured Cap1 becomes Total, which is added
    ''' to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0.0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund 42. The method computes the fund amount, caps it at a taxable limit
    ''' proportional to paid days, and splits it into an exempt part bounded by the remaining
    ''' exemption. It publishes the exempt part in EX42 and adds the taxable remainder to PSGR.
    ''' MOD_CALCULO "F" changes which days count and can cancel the amount.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                          ByVal MOD_CALCULO As String)
        Dim DiasAg As Double = 0.0
        Dim DiasSalud As Double = 0.0
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' AplicaUma "SI" picks the UMA daily value as the cap base, otherwise the
                ' minimum-wage value. The exemption base on the next line is chosen separately by
                ' the Exento_UMA flag.
                Dim m1_Tope_UMA_Diario As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim m1_Desc_UMA_Diario As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim npTopeFondaAhorro As Double, nmTopeFondoAhorro As Double, nTopeFaGravable As Double
                Dim iMes As Integer
                Dim Dias_Trabajados As Double, HorasNormales As Double, FactorPv As Double
                Dim eFaltasFinSemana As Double, HorasTotalesX As Double

                ' DVAC days count as worked days only outside mode "F". In mode "F" they are
                ' dropped from both the cap and the fund days.
                Dias_Trabajados = .Item("DVAC").Total
                If MOD_CALCULO = "F" Then Dias_Trabajados = 0

                'TOTAL DE PRESTACIONES
                nTopeFaGravable = m1_Tope_UMA_Diario * 30 * 10 * 0.13

                ' The monthly cap (base × 30 × 10 × 0.13) is turned into a per-day rate and
                ' multiplied by paid days. For example, a base of 100 gives 3900 a month, or 130 a
                ' day. Fifteen days then cap the fund at 1950.
                nTopeFaGravable = (nTopeFaGravable / 30) * (.Item("DNOM").Total + Dias_Trabajados + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                'TOPE PARA FONDO DE AHORRO

                nmTopeFondoAhorro = m1_Desc_UMA_Diario * 30 * 10 * 0.13
                ' The exemption limit uses the same formula and subtracts the EX42 already
                ' accumulated this month from the annual collection. It is clamped to zero, so a
                ' prior 4000 against a 3900 limit leaves no exemption.
                nmTopeFondoAhorro -= ANUALES.Item("EX42").AcumuladoMensual

                nmTopeFondoAhorro = IIf(nmTopeFondoAhorro <= 0, 0, nmTopeFondoAhorro)

                iMes = PERIODO.Dias

                ' In the captured path a nonzero Cap1 is paid as is and becomes fully exempt.
                ' Neither the taxable cap nor the exemption limit is applied to it.
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        npTopeFondaAhorro = mCONCEPTOS.Item("42").Total
                    Else
                        npTopeFondaAhorro = 0.0
                        mCONCEPTOS.Item("42").Total = npTopeFondaAhorro
                    End If

                    ' In mode "F" for an entry not flagged IsFiniquito, all entered values are
                    ' cleared and Capturado is reset. This changes the caller's concept, so later
                    ' code sees it as not captured.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                        npTopeFondaAhorro = 0.0
                        mCONCEPTOS.Item("42").Cap1 = npTopeFondaAhorro
                        mCONCEPTOS.Item("42").Cap2 = npTopeFondaAhorro
                        mCONCEPTOS.Item("42").Cap3 = npTopeFondaAhorro
                        mCONCEPTOS.Item("42").Total = npTopeFondaAhorro
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    .Item("42").Exento = npTopeFondaAhorro
                Else
                    ' Both exclusion lists are comma-delimited strings. Wrapping the key in commas
                    ' prevents partial matches, such as "30" inside ",304,". A match exits
                    ' immediately, leaving 42, EX42 and PSGR unchanged for that worker.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                    ' This sums day counts (worked days, DIASC, DPEND and SEPD), not hours.
                    HorasNormales = Dias_Trabajados + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total

                    eFaltasFinSemana = .Item("DAUS").Total - .Item("DIASO").Total

                    ' Effective days are DVIG plus those days minus the weekend-absence
                    ' difference, floored at zero. For example, DVIG 15, other days 0, DAUS 2 and
                    ' DIASO 1 give 14.
                    HorasTotalesX = .Item("DVIG").Total + HorasNormales - eFaltasFinSemana
                    If HorasTotalesX <= 0 Then
                        HorasTotalesX = 0
                    End If
                    ' ESTE DATO ERA PARA TOTAL HORAS PAGADAS TODO EL MES
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        FactorPv = gPARAMS02.FondoAhorroSp
                    Else
                        FactorPv = gPARAMS02.FondoAhorroCp
                    End If
                    ' The factor depends on whether TipoTrabajador starts with "S". For example,
                    ' 300 × 14 × 0.13 = 546.
                    npTopeFondaAhorro = TRABAJADOR.SueldoDiario * HorasTotalesX * FactorPv

                    ' Cap1 is overwritten with the day count used, so a later run sees the
                    ' computed days rather than an entered value.
                    .Item("42").Cap1 = HorasTotalesX
                    .Item("42").Total = npTopeFondaAhorro

                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                        npTopeFondaAhorro = 0.0
                        mCONCEPTOS.Item("42").Cap1 = npTopeFondaAhorro
                        mCONCEPTOS.Item("42").Cap2 = npTopeFondaAhorro
                        mCONCEPTOS.Item("42").Cap3 = npTopeFondaAhorro
                        mCONCEPTOS.Item("42").Total = npTopeFondaAhorro
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    ' The paid amount is first capped at the prorated taxable limit. The exempt
                    ' part is then the smaller of that amount and the remaining exemption. For
                    ' example, 546 against caps of 1950 and 300 pays 546, exempts 300 and adds 246
                    ' to PSGR.
                    If npTopeFondaAhorro > nTopeFaGravable Then
                        npTopeFondaAhorro = nTopeFaGravable
                    End If

                    If npTopeFondaAhorro > nmTopeFondoAhorro Then
                        .Item("42").Exento = nmTopeFondoAhorro
                    Else
                        .Item("42").Exento = npTopeFondaAhorro
                    End If

                End If
                ' Total is rewritten from the capped amount, so the prorated cap also reduces what
                ' is paid, not only the exempt share.
                .Item("42").Total = npTopeFondaAhorro

                .Item("EX42").Total = .Item("42").Exento
                .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total

                ' Payroll type 6 clears the fund amount, its exempt entry and its taxable part
                ' after the split above.
                If PERIODO.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If

                ' For company "001", the worker's first row in gdtDATOsEXTRAS is consulted. Single
                ' quotes in the key are doubled so the Select filter expression parses.
                If TRABAJADOR.ClaveCompania.Trim = "001" Then
                    Dim drsD As DataRow()
                    drsD = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim bCofidece As Boolean = False
                    If drsD.Length > 0 Then
                        ' A missing row or a null COMP_EJECUTIVA counts as False.
                        bCofidece = IIf(Not IsDBNull(drsD(0).Item("COMP_EJECUTIVA")), drsD(0).Item("COMP_EJECUTIVA"), False)
                    End If

                    ' For flagged workers with a positive concept 13, the fund amount is deducted
                    ' from 13, which becomes fully taxable. For example, 5000 − 546 = 4454.
                    If bCofidece Then
                        If .Item("13").Total > 0 Then
                            .Item("13").Total -= .Item("42").Total
                            .Item("13").Exento = 0.0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Savings fund interest 42A. A captured entry takes the first nonzero of Cap1, Cap2 and Cap3,
    ''' or 0 when all are zero. Exento and Gravado are both zeroed, and no accumulator is touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO
            C = mCONCEPTOS.Item("42A")
            With C
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gas vouchers 43: a captured Cap1 becomes Total, which is added to PGR1 and is fully taxable.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43's Total, so whichever runs
    ''' later decides the value.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0.0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker savings fund refund 44. A captured entry takes the first nonzero entered value.
    ''' Otherwise the Total is the worker's saldo for "54" when that saldo entry exists. Both the
    ''' exempt and taxable parts are set to zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                Dim C As CLS_CONCEPTO
                C = mCONCEPTOS.Item("44")
                If C.Capturado Then
                    If C.Cap1 <> 0.0 Then
                        C.Total = C.Cap1
                    ElseIf C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    ElseIf C.Cap3 <> 0 Then
                        C.Total = C.Cap3
                    Else
                        C.Total = 0.0
                    End If
                Else
                    ' When no "54" saldo entry exists, Total keeps its prior value.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        C.Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                C.Exento = 0.0
                C.Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company savings fund refund 44A: same rule as 44, using the "54A" saldo instead.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                Dim C As CLS_CONCEPTO
                C = mCONCEPTOS.Item("44A")
                If C.Capturado Then
                    If C.Cap1 <> 0.0 Then
                        C.Total = C.Cap1
                    ElseIf C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    ElseIf C.Cap3 <> 0 Then
                        C.Total = C.Cap3
                    Else
                        C.Total = 0.0
                    End If
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        C.Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                C.Exento = 0.0
                C.Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund liquidation written into concept 43. A captured entry takes the first nonzero
    ''' entered value. Otherwise Total is concept 54's annual accumulation minus half of concept
    ''' 71's Total. Exento, Gravado and PGR1 are not touched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO
            C = mCONCEPTOS.Item("43")
            If C.Capturado Then
                If C.Cap1 <> 0.0 Then
                    C.Total = C.Cap1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0.0
                End If
            Else
                ' For example, an annual 54 of 10000 and a 71 total of 2000 give 10000 − 1000 =
                ' 9000.
                C.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company savings fund liquidation 43A, using the same rule and the same source concepts 54
    ''' and 71 as the worker version. Both therefore get equal amounts when neither is captured.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO
            C = mCONCEPTOS.Item("43A")
            If C.Capturado Then
                If C.Cap1 <> 0.0 Then
                    C.Total = C.Cap1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0.0
                End If
            Else
                C.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Combined savings fund liquidation 44Z. It must run after 44, 44A and 28 are computed,
    ''' because it sums them and then zeroes all three.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If the entry is captured but all three entered values are zero, Total keeps its
                ' prior value instead of being set to zero.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 5000 + 5000 + 300 give 10300.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source entries are zeroed in both branches, so their amounts appear only
                ' under 44Z afterwards.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0.0
                .Item("44Z").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

#End Region '   PERCEPCIONES

End Class
