' Pieza de CLS_VALMEVEL con las deducciones que llaman sus pasos de cálculo.
' Cada miembro es la forma que comparten la mayoría de las clases de cliente de 002 con el mismo nombre,
' con las claves de concepto de este cliente.
Partial Public Class CLS_VALMEVEL

    ''' <summary>
    ''' Works out the tax for each of the 30, 21 and 29 concepts whose Reglamento is 86, and stores
    ''' their sum in 51B. Each part spreads the concept's amount over 365 and scales it to a 30-day
    ''' month. It adds that slice to a 30-day salary, takes the extra ISPT the slice causes and
    ''' scales it back up to the full amount. The 30, EX30, 21, EX21 and 29 totals must already be
    ''' computed. An exception is only shown in a message box, so totals written before it keep
    ''' their values.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ImpuestosUnidad As New CLS_IMPUESTOS
        Dim ImpuestosUnidadMas As New CLS_IMPUESTOS
        Dim ImpuestosConcepto As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim SueldoTemp, DiasAguinaldo, AguinaldoDiarioPer, AguinaldoDiarioResp As Double
                Dim Dias As Integer
                Dim SueldoMas, DiasAguinaldoMas, AguinaldoDiarioPerMas, ISRBono, Reglamento86 As Double
                Dim ISRdelReglamento, ISRDiario, ISRAguinaldo As Double

                ' The base is always a 30-day month, whatever the period length. Every slice below
                ' is scaled to the same 30 days, so the tax differences compare like with like.
                Dias = 30
                SueldoTemp = mTRABAJADOR.SueldoDiario * Dias
                ' ImpuestosUnidad holds the tax on salary alone. It is computed once and is the
                ' baseline subtracted in all three parts.
                ImpuestosUnidad.CalculoReglamento113SinSubsEmp_(SueldoTemp)
                '###################################################################################
                'Cálculo de Pagos separados
                If .Item("30").Reglamento = 86 Then
                    ' A captured 51B skips the 30 part. Its Cap1 also becomes the final 51B total
                    ' further down.
                    If .Item("51B").Capturado Then
                        Reglamento86 = .Item("51B").Cap1
                    Else
                        AguinaldoDiarioPer = .Item("30").Total - .Item("EX30").Total
                        ' Example: SueldoDiario 500 gives SueldoTemp 15000. A 30 minus EX30 of
                        ' 7300 gives 7300 / 365 * 30 = 600 added to the month, so the tax is
                        ' recomputed on 15600.
                        DiasAguinaldo = AguinaldoDiarioPer / 365 * Dias
                        SueldoMas = SueldoTemp + DiasAguinaldo
                        ImpuestosUnidadMas.CalculoReglamento113SinSubsEmp_(SueldoMas)
                        ' The tax on 15600 minus the tax on 15000 is the extra tax caused by the
                        ' 600 slice.
                        ISRdelReglamento = ImpuestosUnidadMas.ISPT - ImpuestosUnidad.ISPT
                        If DiasAguinaldo <> 0.0 Then
                            ' Dividing by the slice gives the tax per unit of slice, which is then
                            ' applied to the whole 7300. With no slice (30 equal to EX30) the part
                            ' is zero and the division is skipped.
                            ISRDiario = ISRdelReglamento / DiasAguinaldo
                            Reglamento86 = AguinaldoDiarioPer * ISRDiario
                        Else
                            Reglamento86 = 0.0
                        End If

                        ' A nonzero captured 890Z or 590Z cancels only this 30 part. The 21 and 29
                        ' parts are still added.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0.0 Or .Item("590Z").Cap1 <> 0) Then
                            Reglamento86 = 0.0
                        End If
                    End If

                Else
                    Reglamento86 = 0.0
                End If
                '###################################################################################
                '###################################################################################
                'Cálculo de Bono 21
                If .Item("21").Reglamento = 86 Then
                    '###################################################################################
                    AguinaldoDiarioPerMas = .Item("21").Total - .Item("EX21").Total
                    ' Same scheme as the 30 part, using 21 minus EX21. ImpuestosConcepto is
                    ' recalculated here and again for 29, so each part is measured against the
                    ' same salary-only baseline and not against the other parts.
                    DiasAguinaldoMas = AguinaldoDiarioPerMas / 365 * Dias
                    SueldoMas = SueldoTemp + DiasAguinaldoMas
                    ImpuestosConcepto.CalculoReglamento113SinSubsEmp_(SueldoMas)
                    ISRdelReglamento = ImpuestosConcepto.ISPT - ImpuestosUnidad.ISPT
                    If DiasAguinaldoMas <> 0.0 Then
                        ISRDiario = ISRdelReglamento / DiasAguinaldoMas
                        ISRBono = AguinaldoDiarioPerMas * ISRDiario
                    Else
                        ISRBono = 0.0
                    End If
                    '###################################################################################
                Else
                    ISRBono = 0.0
                End If
                '###################################################################################
                '###################################################################################
                'Cálculo de Aguinaldo 29
                If .Item("29").Reglamento = 86 Then
                    '###################################################################################
                    AguinaldoDiarioPerMas = .Item("29").Total
                    ' The 29 part uses its full total, with no exempt amount subtracted.
                    DiasAguinaldoMas = AguinaldoDiarioPerMas / 365 * Dias
                    SueldoMas = SueldoTemp + DiasAguinaldoMas
                    ImpuestosConcepto.CalculoReglamento113SinSubsEmp_(SueldoMas)
                    ISRdelReglamento = ImpuestosConcepto.ISPT - ImpuestosUnidad.ISPT
                    If DiasAguinaldoMas <> 0.0 Then
                        ISRDiario = ISRdelReglamento / DiasAguinaldoMas
                        ISRAguinaldo = AguinaldoDiarioPerMas * ISRDiario
                    Else
                        ISRAguinaldo = 0.0
                    End If
                    '###################################################################################
                Else
                    ISRAguinaldo = 0.0
                End If
                '###################################################################################
                '###################################################################################
                If .Item("51B").Capturado Then
                    ' A captured 51B wins over the three computed parts.
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' The parts are summed, and a negative sum is floored at zero.
                    .Item("51B").Total = Reglamento86 + ISRBono + ISRAguinaldo
                    If .Item("51B").Total < 0.0 Then
                        .Item("51B").Total = 0.0
                    End If
                End If

                'verificar si esta calculando isr para nómina especial y si tiene marcada la proyección
                'Se indicó no hacer proyección para nómina especial que implique cálculo de ISPT
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    ' This reset runs whichever path 51B took. It applies only to periods that are
                    ' IsEspecial but not IsEspecial2.
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
                '###################################################################################
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51C either from its captured Cap1 or from the worker's pending 51C balances. It
    ''' charges at most the scheduled discount and moves what remains to the 51C Saldo.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                     mPERIODO As CLS_PERIODO,
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Captured: a nonzero Cap1 becomes the total, and zero clears it. Balances are not
            ' read on this path.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    ' Only balances whose ClaveConcepto is 51C count. Without a saldos collection,
                    ' the total keeps its previous value.
                    For Each mSALDO As CLS_SALDOS In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            Dim mAuxSaldo As Double = mSALDO.Saldo - mSALDO.Descuento
                            With mCONCEPTOS("51C")
                                ' Example: Saldo 1000 and Descuento 300 leave 700, so 300 is added
                                ' and Saldo becomes 700. Saldo 200 and Descuento 300 leave -100,
                                ' so only the remaining 200 is added and Saldo becomes 0. The
                                ' total is added to rather than assigned, so several 51C balances
                                ' accumulate on top of any earlier 51C total.
                                .Total += IIf(mAuxSaldo > 0, mSALDO.Descuento, mSALDO.Saldo)
                                mCONCEPTOS("51C").Saldo = IIf(mAuxSaldo > 0, mAuxSaldo, 0)
                            End With
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D amount by its sign to 890Z or 590Z, then clears 51D, so a captured 51D
    ''' ends with a zero total. Example: Cap1 -150 sets 890Z to 150, and Cap1 200 sets 590Z to 200.
    ''' Cap1 0 only clears 51D.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If

                    ' Capturado is cleared as well, so a second call in the same run leaves 890Z
                    ' and 590Z untouched.
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into the 51E total, without checking
    ''' Capturado. When all three are zero, the total keeps whatever value it had.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 52 from the worker's integrated salary, the day totals in the concepts and the rate
    ''' row in effect at the period start. A capture takes precedence. Otherwise, workers below the
    ''' salary floor get zero and the rest get the sum of five parts. DVIG, DPEND, DVAC, DPXP and
    ''' DAUS must already hold their day totals.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_52_Imss
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCveCompania As String = ""
            Dim mTRABAJADOR_TMP As CLS_TRABAJADORc
            Dim mPERIODO_TMP As CLS_PERIODO
            Dim gdtCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS

            gdtCOL_CONCEPTO = mCONCEPTOS : mPERIODO_TMP = mPERIODO : mTRABAJADOR_TMP = mTRABAJADOR
            Dim SueldoMinimoZona, ImporteUMA As Double

            ImporteUMA = IIf(gdtCOL_CONCEPTO("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' AplicaUma "SI" on 52 selects gPARAMS02.UMA_Diario as the minimum used in the caps
            ' below. Any other value selects SalarioMinimoDf.
            SueldoMinimoZona = IIf(gdtCOL_CONCEPTO("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasdelMesNominal = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim DiasEnfermedadMaternidad, Dias_CtaInd, Dias_Moto, IncapacidadPersona, FactorObrero As Integer, FactorPatronAux, FactorObreroAux As Double, PrimaRgoTrabajo As Integer

            DiasEnfermedadMaternidad = gdtCOL_CONCEPTO("DVIG").Total + gdtCOL_CONCEPTO("DPXP").Total

            mCONCEPTO = mCONCEPTOS.Item("52")

            ' Captured: the first nonzero of Cap1, Cap2 and Cap3 becomes the total, and all zero
            ' clears it. A nonzero Cap1 also replaces the DVIG total.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    mCONCEPTOS.Item("DVIG").Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                ' Below the floor, the total is set to zero and the function returns before 52A is
                ' touched. The floor always uses SalarioMinimoDf, even when AplicaUma selects
                ' UMA_Diario for the parts.
                If mTRABAJADOR_TMP.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOS.Item("52").Total = 0
                    Exit Function
                End If

                Dim dv As Double
                Dim dpt As Double
                Dim Patron1, Patron2, Patron3, Obrero As Double

                dv = (gdtCOL_CONCEPTO("DVAC").Total * gdtCOL_CONCEPTO("21").Total + gdtCOL_CONCEPTO("30").Total) / 365
                dpt = (gdtCOL_CONCEPTO("10").Total + gdtCOL_CONCEPTO("19").Total + gdtCOL_CONCEPTO("18").Total + gdtCOL_CONCEPTO("17").Total + gdtCOL_CONCEPTO("45").Total) / mTRABAJADOR_TMP.DiasTrabajados

                Dim sbc As Double

                sbc = mTRABAJADOR.SueldoIntegrado

                ' Only the first row is used, which is the one with the latest FECHA not after the
                ' period's start date (FechaInicial), so old periods use their own rates.
                Dim filas As DataRow() = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                Dim Cuota_Patronal_Fija, PorcentajeCuotaPatronal2, PorcentajeCuotaPatronal3, PorcentajeCuotaObrero, CuotaPatronalTresSm As Double


                ' With no row in effect, every rate stays zero, so each part and the total come
                ' out as zero.
                If filas.Length > 0 Then
                    Dim _fila As DataRow = filas(0)
                    ' A null column reads as zero.
                    Cuota_Patronal_Fija = IIf(Not IsDBNull(_fila.Item("cpt")), _fila.Item("cpt"), 0)
                    PorcentajeCuotaPatronal2 = IIf(Not IsDBNull(_fila.Item("pdt")), _fila.Item("pdt"), 0)
                    PorcentajeCuotaPatronal3 = IIf(Not IsDBNull(_fila.Item("crpt")), _fila.Item("crpt"), 0)
                    PorcentajeCuotaObrero = IIf(Not IsDBNull(_fila.Item("ivt")), _fila.Item("ivt"), 0)

                    CuotaPatronalTresSm = IIf(Not IsDBNull(_fila.Item("cvt")), _fila.Item("cvt"), 0)

                    ' PrimaRgoTrabajo and FactorObrero are Integer, so these columns are rounded
                    ' to whole numbers of minimums.
                    PrimaRgoTrabajo = IIf(Not IsDBNull(_fila.Item("cvst")), _fila.Item("cvst"), 0)
                    FactorObrero = IIf(Not IsDBNull(_fila.Item("ivst")), _fila.Item("ivst"), 0)

                End If

                ' Dias_CtaInd is an Integer, so the summed day totals are rounded. DAUS days count
                ' only in the first three parts.
                Dias_CtaInd = gdtCOL_CONCEPTO("DVIG").Total + gdtCOL_CONCEPTO("DPEND").Total + gdtCOL_CONCEPTO("DVAC").Total + gdtCOL_CONCEPTO("DPXP").Total
                Dias_Moto = gdtCOL_CONCEPTO("DAUS").Total
                IncapacidadPersona = gdtCOL_CONCEPTO("DINCAP").Total

                ' Only the salary above three minimums is charged, floored at zero. Example: sbc
                ' 400, minimum 100, cpt 1.1 and 15 days give (400 - 300) * 0.011 * 15 = 16.5.
                Patron1 = (sbc - SueldoMinimoZona * 3) * (Cuota_Patronal_Fija / 100) * (Dias_CtaInd + Dias_Moto)
                If Patron1 < 0 Then Patron1 = 0

                ' The next two parts charge the full sbc for the same days.
                Patron2 = sbc * (PorcentajeCuotaPatronal2 / 100) * (Dias_CtaInd + Dias_Moto)
                Patron3 = sbc * (PorcentajeCuotaPatronal3 / 100) * (Dias_CtaInd + Dias_Moto)

                ' The ivt part caps the salary at FactorObrero minimums and uses only Dias_CtaInd.
                ' Example: FactorObrero 25 and minimum 100 give a cap of 2500, and a salary of 400
                ' falls below it, so it is charged in full.
                If mTRABAJADOR.SueldoIntegrado >= FactorObrero * SueldoMinimoZona Then
                    FactorPatronAux = SueldoMinimoZona * (FactorObrero) * (PorcentajeCuotaObrero / 100) * (Dias_CtaInd)

                Else
                    FactorPatronAux = (mTRABAJADOR.SueldoIntegrado) * (PorcentajeCuotaObrero / 100) * (Dias_CtaInd)
                End If

                ' The cvt part works the same way, with a cap of PrimaRgoTrabajo minimums.
                If mTRABAJADOR.SueldoIntegrado >= PrimaRgoTrabajo * SueldoMinimoZona Then
                    FactorObreroAux = SueldoMinimoZona * (PrimaRgoTrabajo) * (CuotaPatronalTresSm / 100) * (Dias_CtaInd)

                Else
                    FactorObreroAux = (mTRABAJADOR.SueldoIntegrado) * (CuotaPatronalTresSm / 100) * (Dias_CtaInd)
                End If

                If Patron1 < 0 Then
                    Patron1 = 0
                End If

                ' 52A is cleared only on this computed path. The captured path and the floor exit
                ' leave it as it was.
                mCONCEPTOS("52").Total = Patron1 + Patron2 + Patron3 + FactorPatronAux + FactorObreroAux
                mCONCEPTOS("52A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps 53 and 45 in step: a capture writes Cap1 to both, and otherwise 53 mirrors the 45
    ''' total, which must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53").Capturado Then

                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("53").Cap1
                            mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("53").Cap1

                        Else
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("45").Total
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the 42 total, which must already be computed, into 54 and 54A unless 54 is captured.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then

                        ' A captured 54 with a zero Cap1 leaves 54 and 54A at their previous
                        ' values. The TipoNomina 6 rule does not apply on the captured path.
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If

                    Else

                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        If .TipoNomina = 6 Then 'Direccion de recursos humanos: Suspendio Fondo de Ahorro
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 55 from its capture or from CLS_CONCEPTO.CalculaPensionAlimenticia. PERC, 51, 51A, 52
    ''' and NOGR must already hold their totals.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' LoadKardexBasico is called on the worker before every computed
                            ' calculation.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Six of the middle arguments are passed as zero.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave,
                                                                mPERIODO.TipoNomina, mPERIODO.Clave,
                                                                mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total,
                                                                mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total,
                                                                0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes 51C from a capture, or as a share of PGR3 at the worker's average tax rate on a
    ''' monthly salary. It writes the same 51C total as d_51C_AJUSTE_CREDITO_, but assigns instead
    ''' of adding. The order in which the two run therefore decides the result.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("51C")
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
                    '   CALCULA EL PORCENTAJE DEL ISPT INTEGRADO QUE SE DEBE PAGAR POR SER VACACIONES
                    Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' The month length follows the period's start month, so a 31-day month gives a
                    ' larger base than a 30-day one.
                    Dim SueldoMensual As Double = (mTRABAJADOR.SueldoDiario * DiasMes)
                    Dim cIMPS79 As New CLS_IMPUESTOS

                    cIMPS79.CalculoReglamento113SinSubsEmp_(SueldoMensual)
                    ' This is an average rate, not a marginal one. Example: SueldoDiario 300 over
                    ' 31 days gives 9300, and an ISPT of 930 gives 0.1, so a PGR3 of 5000 gives
                    ' 500.
                    Dim PorcentajeImpuesto As Double = cIMPS79.ISPT / SueldoMensual

                    '   AGREGO EL CALCULO A LA PERCEPCION 51C DE ACUERDO AL TOTAL DE LA ROTACION DE PERSONAL.
                    Dim PercepcionBase As Double = mCONCEPTOS.Item("PGR3").Total
                    Dim TotalImpuesto As Double = PercepcionBase * PorcentajeImpuesto
                    If TotalImpuesto < 0 Then
                        ' A negative result goes into 800 as a positive amount, and 51C is set to
                        ' zero. Otherwise 800 is not touched.
                        mCONCEPTOS.Item("800").Total = (TotalImpuesto * -1)
                        .Total = 0
                    Else
                        .Total = TotalImpuesto
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

End Class
