' Computes a set of extra payroll concepts for one worker and one period: attendance and
' productivity bonuses, the savings-fund contribution and its interest, and the return and
' settlement of fund balances. Each method reads and writes items of the shared concept
' collection, keyed by concept code, so results pass between methods through that collection and
' every method returns Nothing. Several methods add into accumulator items such as PGR1, PSGR or
' EX44, so those items must start from a known value and each method should run once per
' calculation. Order matters where one concept reads another: 44Z consumes the totals of 44, 44A
' and 28, and 41A feeds 53E. Each method catches its own errors and shows them in a message box,
' leaving any writes already made in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO


#Region " CONCEPTOS "

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' Sets 41A from the captured amount, using Cap2 when it is nonzero and Cap1 otherwise, then
    ''' adds a fixed month-end bonus for company 012 chosen by characters 5 to 7 of the trimmed
    ''' position key. The final amount is copied into 53E, added to PGR1 and left fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                           ByVal mPERIODO As CLS_PERIODO,
                                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' When 41A is not captured its Total is kept as it was on entry, so the bonuses
                ' below add to that prior value.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                'VALDAMOS PREMIO DE ASISTENCIA PARA EJECUTIVOS DE VENTAS 012 
                With mTRABAJADOR
                    ' VB's And does not short-circuit, so ClaveCompania.Trim runs even when the
                    ' period is not month-end; a Nothing key throws and is reported by the catch.
                    If .ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then
                        ' Mid is 1-based, so for a trimmed key such as ABCD605X it returns 605 and
                        ' adds 100. A key shorter than five characters yields an empty string and
                        ' matches no group.
                        If Mid(.ClavePuesto.Trim, 5, 3) = "605" Or Mid(.ClavePuesto.Trim, 5, 3) = "615" Or Mid(.ClavePuesto.Trim, 5, 3) = "623" Then
                            mCONCEPTOS.Item("41A").Total += 100
                        End If

                        ' The three code groups share no code, so at most one of the 100, 150 or
                        ' 80 additions applies to a worker.
                        If Mid(.ClavePuesto.Trim, 5, 3) = "610" Or Mid(.ClavePuesto.Trim, 5, 3) = "628" Then
                            mCONCEPTOS.Item("41A").Total += 150
                        End If

                        If Mid(.ClavePuesto.Trim, 5, 3) = "612" Or Mid(.ClavePuesto.Trim, 5, 3) = "613" Or Mid(.ClavePuesto.Trim, 5, 3) = "616" Or Mid(.ClavePuesto.Trim, 5, 3) = "601" Or Mid(.ClavePuesto.Trim, 5, 3) = "607" Or Mid(.ClavePuesto.Trim, 5, 3) = "608" Then
                            mCONCEPTOS.Item("41A").Total += 80
                        End If

                    End If
                End With

                ' 53E is assigned and therefore mirrors 41A including any bonus, while PGR1 is
                ' accumulated, so running this method twice adds 41A to PGR1 twice.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total


                ' With Exento fixed at zero, Gravado always equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' Takes Cap1 when captured. Otherwise only workers with company 005 and branch 005 receive the
    ''' Cap1 value of concept 40B, and all others keep the prior 41B total. The result is added to
    ''' PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End With
                End If

                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' When captured, Cap1 is treated as a day count and multiplied by the daily salary. Otherwise
    ''' a qualifying worker earns one daily salary, which is lost on any net absence or any DIASR
    ''' day. In both paths 40B is overwritten with the same amount and made fully taxable, and 41C
    ''' is added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Holds the net absence days, DAUS minus DIASO, for the uncaptured case.
        Dim Total As Double

        Try

            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    With mTRABAJADOR
                        ' Only company 002, factor category S, worker types SNA or SPA, and
                        ' departments 304 or 1022 qualify; CategoriaFactor is compared without
                        ' trimming, unlike the other keys.
                        If .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            mCONCEPTOS.Item("41C").Total = .SueldoDiario
                            ' For example, DAUS 2 and DIASO 2 give 0 and keep the bonus, while
                            ' DAUS 1 and DIASO 0 give 1 and zero it.
                            Total = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                            If Total <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then
                                mCONCEPTOS.Item("41C").Total = 0
                            End If
                            ' In the uncaptured path 40B is touched only for qualifying workers;
                            ' everyone else keeps the prior 40B values.
                            mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                            mCONCEPTOS.Item("40B").Exento = 0
                            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                        End If
                    End With
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' A captured Cap1 replaces the total, and otherwise the prior total stays; either way the
    ''' amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' Follows the same capture, PGR1 and fully taxable pattern as 41D, applied to concept 41E.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' Computes savings-fund concept 42 and its exempt part EX42. A nonzero captured Cap1 is taken
    ''' as the amount and treated as fully exempt. Otherwise the amount is daily salary times
    ''' adjusted days times a rate chosen by worker type, capped by a prorated salary-based limit,
    ''' and the exempt part is limited by what remains of the monthly exemption. MOD_CALCULO F
    ''' ignores vacation days and clears the concept unless it is marked for settlement. The taxable
    ''' part goes to PSGR except in payroll type 6, and for flagged company 001 workers the amount
    ''' is subtracted from concept 13.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal MOD_CALCULO As String) As Object

        Dim Tope_AhorroPres As Double
        Dim TOPE_FA As Double
        Dim TopeUMA As Double
        Dim TopExUMA As Double
        Dim TopExento As Double

        Dim DiasPago As Integer
        Dim DiasLab As Double, DiasPerc As Double
        Dim DiasAusen As Double
        Dim DiasDesc As Double

        Dim aMonto As Double
        Dim aTasa As Double

        DiasPerc = 0 : DiasDesc = 0

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' IIf evaluates both branches and returns Object. AplicaUma picks the
                        ' daily base for the contribution cap, and Exento_UMA separately picks the
                        ' base for the exemption cap: UMA or minimum wage.
                        TopeUMA = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) 'TOPE DEL SALARIO DIARIO PARA AMBOS CASOS
                        TopExUMA = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        DiasAusen = .Item("DVAC").Total
                        ' In mode F the vacation days are dropped from both the cap proration and
                        ' the worked-day count below.
                        If MOD_CALCULO = "F" Then
                            DiasAusen = 0
                        End If
                        ' 30 times 10 times 0.13 makes the monthly cap 39 times the daily base.
                        ' The next line turns it into a per-day figure times the counted days; for
                        ' example, a base of 100 gives 3900, and with 15 counted days that is 130
                        ' times 15, or 1950.
                        Tope_AhorroPres = TopeUMA * 30 * 10 * 0.13
                        'Por mensualidad
                        Tope_AhorroPres = (Tope_AhorroPres / 30) * (.Item("DNOM").Total + DiasAusen + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        ' The exemption cap uses the same 39-times formula on its own base, minus
                        ' what EX42 has already exempted this month in the annual collection,
                        ' floored at zero; for example, 3900 with 3000 already exempt leaves 900.
                        TOPE_FA = TopExUMA * 30 * 10 * 0.13
                        TopExento = TOPE_FA - mANUALES.Item("EX42").AcumuladoMensual
                        TopExento = IIf(TopExento <= 0, 0, TopExento)

                        DiasPago = mPERIODO.Dias
                        ' A captured amount bypasses both caps and the department and position
                        ' exclusions, and the whole amount becomes exempt.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                .Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                aMonto = mCONCEPTOS.Item("42").Total
                            Else
                                aMonto = 0
                                mCONCEPTOS.Item("42").Total = aMonto
                            End If
                            ' In mode F a concept not marked for settlement is emptied and flagged
                            ' as not captured, so the zero it leaves is not mistaken for a capture
                            ' later.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                aMonto = 0
                                mCONCEPTOS.Item("42").Cap1 = aMonto
                                mCONCEPTOS.Item("42").Cap2 = aMonto
                                mCONCEPTOS.Item("42").Cap3 = aMonto
                                mCONCEPTOS.Item("42").Total = aMonto
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            .Item("42").Exento = aMonto
                        Else
                            ' The exclusion lists are comma-delimited strings. Wrapping the key in
                            ' commas means department 30 matches ,30, but not ,304,, so a list
                            ' needs leading and trailing commas for its first and last entries to
                            ' match. GoTo FIN leaves before 42, EX42 and PSGR are written.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then GoTo FIN
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then GoTo FIN

                            DiasLab = .Item("DVIG").Total + DiasAusen + .Item("SEPD").Total + .Item("DPEND").Total
                            DiasPerc = DiasAusen + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            DiasDesc = .Item("DAUS").Total - .Item("DIASO").Total
                            ' Worked days are DVIG plus payable days (vacation, DIASC, DPEND,
                            ' SEPD) minus net absences. For example, DVIG 15 with nothing payable,
                            ' DAUS 2 and DIASO 1 gives 14.
                            DiasLab = .Item("DVIG").Total + DiasPerc - DiasDesc

                            ' Negative day counts, when absences exceed the days counted, are
                            ' floored to zero so the amount cannot go negative.
                            If DiasLab <= 0 Then DiasLab = 0
                            ' A trimmed worker type starting with S takes the FondoAhorroSp rate,
                            ' and any other type takes FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                aTasa = gPARAMS02.FondoAhorroSp
                            Else
                                aTasa = gPARAMS02.FondoAhorroCp
                            End If

                            ' For example, a daily salary of 500 over 14 days at a rate of 0.13
                            ' gives 910. Cap1 keeps the day count, while Total holds the uncapped
                            ' amount until the shared assignment below applies the cap.
                            aMonto = mTRABAJADOR.SueldoDiario * DiasLab * aTasa
                            .Item("42").Cap1 = DiasLab
                            .Item("42").Total = aMonto

                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                aMonto = 0
                                mCONCEPTOS.Item("42").Cap1 = aMonto
                                mCONCEPTOS.Item("42").Cap2 = aMonto
                                mCONCEPTOS.Item("42").Cap3 = aMonto
                                mCONCEPTOS.Item("42").Total = aMonto
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The cap is applied after the mode F clearing, so a cleared amount
                            ' stays zero.
                            If aMonto > Tope_AhorroPres Then
                                aMonto = Tope_AhorroPres
                            End If

                            ' The exempt part is the smaller of the capped amount and the
                            ' remaining monthly exemption; for example, 910 against 900 remaining
                            ' exempts 900.
                            If aMonto > TopExento Then
                                .Item("42").Exento = TopExento
                            Else
                                .Item("42").Exento = aMonto
                            End If
                        End If

                        ' Both paths meet here: Total takes the final, possibly capped amount and
                        ' EX42 mirrors the exempt part.
                        .Item("42").Total = aMonto
                        .Item("EX42").Total = .Item("42").Exento


                        ' Payroll type 6 pays no fund contribution, so the values are zeroed
                        ' and PSGR is not increased. Otherwise PSGR receives the taxable part.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        Else
                            .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total
                        End If

                        ' For company 001 the worker is looked up with DataTable.Select. Single
                        ' quotes are doubled so that a key containing an apostrophe still forms a
                        ' valid filter expression, and only the first matching row is read.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            Dim mDatos() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                            Dim EsComp As Boolean = False
                            ' A missing row or a DBNull flag both count as not flagged.
                            If mDatos.Length > 0 Then EsComp = IIf(Not IsDBNull(mDatos(0).Item("COMP_EJECUTIVA")), mDatos(0).Item("COMP_EJECUTIVA"), False)
                            If EsComp Then
                                ' Only a positive 13 total is reduced, by the final 42 total,
                                ' which is zero for payroll type 6. If 42 exceeds 13, the result
                                ' goes negative.
                                If .Item("13").Total > 0 Then
                                    .Item("13").Total -= .Item("42").Total  'DESCONTAMOS LA DEVOLUCION DEL APORTE AL S143 QUE VIENE PARA PJR  
                                    .Item("13").Exento = 0
                                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                End If
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
' Reached both on normal completion and from the exclusion jumps, which leave the Try block and
' skip every later statement.
FIN:
    End Function


#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or zero; an uncaptured
    ''' one keeps its prior total. Exento and Gravado are both zeroed, and nothing is added to any
    ''' accumulator.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' Takes Cap1 when captured, adds the total to PGR1 and makes it fully taxable. The
    ''' fund-liquidation method below also writes the Total of item 43, so whichever runs later sets
    ''' its final value.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' A captured concept takes the first nonzero Cap and leaves Exento, Gravado and EX44
    ''' untouched. Otherwise the worker's 54 balance becomes the total, fully exempt, and is added
    ''' to EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            ' With no capture and no 54 balance entry, the total keeps its prior
                            ' value.
                            If mSALDOS.Item("54") IsNot Nothing Then
                                .Total = mSALDOS.Item("54").Saldo
                                .Exento = .Total
                                .Gravado = 0
                                mCONCEPTOS.Item("EX44").Total += .Total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' Mirrors the worker-side return but reads the 54A balance. EX44 is shared, so it accumulates
    ''' both returns when both are uncaptured.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44A")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            If mSALDOS.Item("54A") IsNot Nothing Then
                                .Total = mSALDOS.Item("54A").Saldo
                                .Exento = .Total
                                .Gravado = 0
                                mCONCEPTOS.Item("EX44").Total += .Total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' The uncaptured total is the yearly accumulation of 54 minus half of 71. Division binds
    ''' tighter than subtraction, so 1000 and 200 give 900.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' The uncaptured formula reads the same 54 and 71 sources as the 43 method, so both concepts
    ''' get the same amount unless one is captured.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CONCEPTOS EXTRAS "

    ''' <summary>
    ''' Unless captured, 44Z combines the totals of 44, 44A and 28. This must run after the methods
    ''' that fill 44 and 44A. A capture with all three Caps zero keeps the prior 44Z total rather
    ''' than setting zero.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source totals are zeroed even when 44Z is captured, so the combined amount
                ' is paid only once. Only Total is cleared; their Exento values and EX44 keep what
                ' the return methods wrote.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

#End Region


#End Region


End Class
