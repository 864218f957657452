' Computes one worker's payroll concepts for one period. Each method reads and writes entries of
' the concept collection by code and leaves its result in that entry's Total, and usually in
' Exento and in Gravado as Total minus Exento. For most concepts a hand-captured value wins, taken
' from the first nonzero of Cap1, Cap2 and Cap3. Otherwise the amount comes from the day concepts
' DVIG, DVAC and DPEND, the daily wage, parameters in gPARAMS02 or the balance collection. Several
' methods add with += into running concepts such as PGR1, PGR2, EXEN, EX44 and EX49, so a second
' run counts again, and d_51x needs 31 and EX31 filled first. No method sets its return value, and
' errors inside each Try are shown in a message box while earlier writes stay.
Imports LORVAVEX.ESPIRIT.INCIDENCIAS
Imports LORVAVEX.ESPIRIT.INCAPACIDAD
Partial Public Class CLS_SELTERA : Implements I_FORMULARIO


    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim AnlxOB As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured 32B takes Cap1, else Cap2, else 0; an uncaptured 32B keeps whatever Total
            ' it already held.
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                Else
                    If mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
            End If
            ' PGR2 gets 32B's Total whether or not it was captured, and += means each call adds it
            ' again.
            AnlxOB("PGR2").Total += AnlxOB("32B").Total
            ' With no exempt part, the whole Total is taxable.
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Point 40 is either captured or derived from the minimum wage and the paid days, and it is
    ''' fully taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            Dim AnlxFAh As Double

            With mCONCEPTOS("40")
                ' A captured value is the first nonzero of Cap1, Cap2, Cap3, and 0 when all three
                ' are zero.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Example: SalarioMinimoDf 200, DVIG 14, DVAC 1, DPEND 0 gives 200 * 0.2 * 15
                    ' = 600, and the Total below is 300.
                    AnlxFAh = SalarioMinimo * 0.2 * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total)
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = AnlxFAh / 2
                    Else
                        .Total = AnlxFAh / 2
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like p_40_PremioPuntualidad, with the same capture rule and formula, but writes
    ''' concept 41.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            Dim AnlxFAh As Double

            With mCONCEPTOS("41")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Example: minimum wage 200 and 15 days give 600 here, so Total becomes 300.
                    AnlxFAh = SalarioMinimo * 0.2 * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total)
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = AnlxFAh / 2
                    Else
                        .Total = AnlxFAh / 2
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives savings-fund concept 42, caps it, and records the whole amount as exempt in 42, EX42
    ''' and EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim AnlxFAhItem As Integer, AnlxFAh As Double, AnlxFAStgSp As Double, Ctrl_Faho As Double
            Dim DiasMes As Integer, SalarioMinimo As Double
            Dim vgANLX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vgPRID As CLS_PERIODO = mPERIODO
            Dim vgTRBJ As CLS_TRABAJADORc = mTRABAJADOR

            SalarioMinimo = GetSalarioMinimo_(vgTRBJ, vgPRID)
            ' Example: a minimum wage of 200 gives 200 * 30 * 10 * 0.13 = 7800, halved to a cap of
            ' 3900.
            Ctrl_Faho = SalarioMinimo * 30 * 10 * 0.13
            Ctrl_Faho = Ctrl_Faho / 2
            DiasMes = vgPRID.Dias
            ' Only Cap1 counts here; a captured 42 with Cap1 zero yields 0 even if Cap2 or Cap3
            ' are set.
            If mCONCEPTOS("42").Capturado Then
                If mCONCEPTOS("42").Cap1 <> 0 Then
                    AnlxFAh = mCONCEPTOS("42").Cap1
                Else
                    AnlxFAh = 0
                End If
            Else
                ' Stored in an Integer, so a fractional day sum is rounded to a whole number.
                AnlxFAhItem = vgANLX("DVIG").Total + vgANLX("DVAC").Total + vgANLX("DPEND").Total
                ' A type code starting with "S" uses FondoAhorroSp, and any other code uses
                ' FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    AnlxFAStgSp = gPARAMS02.FondoAhorroSp
                Else
                    AnlxFAStgSp = gPARAMS02.FondoAhorroCp
                End If
                ' Example: SueldoDiario 500, 15 days, factor 0.13 gives 975.
                AnlxFAh = vgTRBJ.SueldoDiario * AnlxFAhItem * AnlxFAStgSp
            End If
            ' The cap also applies to a captured Cap1.
            If AnlxFAh > Ctrl_Faho Then
                AnlxFAh = Ctrl_Faho
            End If
            ' 42 and EX42 both get the capped amount, and EX42 is set before it is added to EXEN.
            vgANLX("42").Total = AnlxFAh
            vgANLX("EX42").Total = AnlxFAh
            vgANLX("EXEN").Total += vgANLX("EX42").Total

            mCONCEPTOS("42").Exento = AnlxFAh
            ' Exento equals Total, so Gravado is 0.
            mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 42A takes the captured amount, or keeps its prior Total when not captured, and feeds no
    ''' accumulator.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
                ' With both parts zero, Total falls in neither the exempt nor the taxable part.
                .Exento = 0 'quitar este renglon en caso de que SI sea deducible
                .Gravado = 0 'quitar este renglon en caso de que SI sea deducible
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays back the worker's savings-fund balance as concept 44, fully exempt, and adds it to
    ''' EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim AnlxF46 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim tmpConcepto As CLS_CONCEPTO
            With mCONCEPTOS("44")
                ' If all three captures are zero there is no fallback to 0, so Total keeps its
                ' prior value.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            End If
                        End If
                    End If
                Else
                    ' When balance 54 is missing, Total is left as it was.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                .Exento = .Total 'quitar este renglon en caso de que NO sea exento 
                .Gravado = .Total - .Exento
                ' EX44 is a running sum; p_44A adds to it too, so after both it holds both
                ' refunds.
                tmpConcepto = mCONCEPTOS("EX44")
                tmpConcepto.Total += .Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as p_44 for concept 44A, fed from balance 54A and also added to EX44.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim AnlxF46 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim tmpConcepto As CLS_CONCEPTO

            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            End If
                        End If
                    End If
                Else
                    ' The company's fund is balance 54A; balance 54 is the worker's, paid by 44.
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If
                .Exento = .Total 'quitar este renglon en caso de que NO sea exento 
                .Gravado = .Total - .Exento

                tmpConcepto = mCONCEPTOS("EX44")
                tmpConcepto.Total += .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")
                ' This method sets only Total; Exento and Gravado of 43 are not touched here.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Division binds before subtraction, so only 71 is halved: 10000 - 2000 / 2 =
                    ' 9000.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same capture rule and formula as p_43, written to concept 43A, and it sets only Total.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim AnlxDbO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vgPRID As CLS_PERIODO = mPERIODO
            Dim vgTRBJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim vgConcepto As CLS_CONCEPTO
            ' Integer day count of this period.
            Dim AnlxDvgeoTotItem As Integer = AnlxDbO("DVIG").Total + AnlxDbO("DVAC").Total + AnlxDbO("DPEND").Total
            ' Days accumulated in the month so far, from mANUALES, also held as an Integer.
            Dim ValesAnuales As Integer = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
            ' Month-to-date amounts of 01, 05 and 20, used by the percentage branch below.
            Dim GravadoAcumulo As Double = mANUALES("01").AcumuladoMensual + mANUALES("05").AcumuladoMensual + mANUALES("20").AcumuladoMensual
            Dim UmaMonto As Double
            ' A worker hired inside this period has no earlier month, so both accumulations are
            ' dropped.
            If vgTRBJ.FechaIngreso >= vgPRID.FechaInicial And vgTRBJ.FechaIngreso <= vgPRID.FechaFinal Then
                ValesAnuales = 0
                GravadoAcumulo = 0
            End If
            ' Only the exact text "SI" selects UMA_Diario; any other value uses SalarioMinimoDf.
            UmaMonto = IIf(vgTRBJ.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The limit is 30 days of that amount, rounded to a whole number; UMA 108.57 gives
            ' 3257.1, which becomes 3257.
            Dim LimiteVales As Double = UmaMonto * 30
            LimiteVales = Math.Round(LimiteVales, 0)
            Dim ValesCalculado As Double = 0
            Dim FactorVales As Double
            ' In a period that is neither month end nor captured, ValesCalculado stays 0, so 45
            ' and 49 come out as 0.
            If vgPRID.IsMesFin Or mCONCEPTOS("45").Capturado Then 'Viene 0 o Capturado
                ' A captured 45 uses Cap1 only, which still goes through the cap and rounding
                ' below.
                If mCONCEPTOS("45").Capturado Then
                    If mCONCEPTOS("45").Cap1 <> 0 Then
                        ValesCalculado = mCONCEPTOS("45").Cap1
                    Else
                        ValesCalculado = 0
                    End If
                Else
                    ' Example: UmaMonto 100, 15 days now and 15 earlier gives 100 * 8 / 30 * 30 =
                    ' 800.
                    If Mid(vgTRBJ.TipoTrabajador.Trim, 1, 1) = "S" And vgPRID.IsMesFin Then ' Solo se paga en el último MES
                        FactorVales = gPARAMS02.ValesDespensaSp
                        ValesCalculado = (UmaMonto * 8) / 30 * (AnlxDvgeoTotItem + ValesAnuales)
                    Else
                        FactorVales = gPARAMS02.ValesDespensaCp
                        ' Percentage of this period's 01, 05 and 20 plus the month-to-date
                        ' amounts; e.g. 10000 at 0.1 gives 1000.
                        ValesCalculado = (AnlxDbO("01").Total + AnlxDbO("05").Total + AnlxDbO("20").Total + GravadoAcumulo) * FactorVales
                    End If
                End If
            End If

            If ValesCalculado > LimiteVales Then
                ValesCalculado = LimiteVales
            End If
            ' Only a fraction above 0.5 rounds up: 123.51 becomes 124, while 123.5 becomes 123.
            If (ValesCalculado - Decimal.Truncate(ValesCalculado)) > 0.5 Then
                ValesCalculado = Decimal.Add(Decimal.Truncate(ValesCalculado), 1)
            Else
                ValesCalculado = Decimal.Truncate(ValesCalculado)
            End If


            mCONCEPTOS("45").Total = ValesCalculado
            ' The cap is whole and rounding up cannot pass it, so Total is at most LimiteVales
            ' here and the exempt part equals Total.
            Dim ControlExentoVales As Double = IIf(mCONCEPTOS("45").Total <= LimiteVales, mCONCEPTOS("45").Total, LimiteVales)
            ' EX49 is assigned, not added, so it restarts from this concept on each call.
            mCONCEPTOS("EX49").Total = ControlExentoVales
            vgConcepto = mCONCEPTOS("EXEN")
            vgConcepto.Total += mCONCEPTOS("EX49").Total

            ' The whole voucher amount is mirrored into 49; 45's own Exento and Gravado are not
            ' set here.
            mCONCEPTOS("49").Total = mCONCEPTOS("45").Total
            mCONCEPTOS("49").Exento = ControlExentoVales
            mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Needs 45 to have run first. It rebuilds 49 as 45 plus 45A and adds 45A on top of the exempt
    ''' amount that 45 left, up to the same limit. Running it twice counts 45A twice in PGR1 and
    ''' can add more of it to EX49, EXEN and 49's exempt part.
    ''' </summary>
    Public Function p_45A_COMPLEMENTO_VALES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim AnlxDbO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vgConcepto As CLS_CONCEPTO

            ' A captured 45A takes Cap1 even when it is zero; an uncaptured one keeps its prior
            ' Total.
            If AnlxDbO("45A").Capturado Then
                AnlxDbO("45A").Total = AnlxDbO("45A").Cap1
            End If
            vgConcepto = AnlxDbO("PGR1")
            vgConcepto.Total += AnlxDbO("45A").Total
            AnlxDbO("45A").Exento = 0
            AnlxDbO("45A").Gravado = AnlxDbO("45A").Total - AnlxDbO("45A").Exento


            ' Same limit as in p_45_ValesDespensa; CDbl is needed because IIf returns Object.
            Dim LimiteVales As Double = Math.Round(CDbl(IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30, 0)
            ' Example: limit 3257, EX49 3000, 45A 500 gives min(500, 257) = 257; an EX49 already
            ' at the limit gives 0.
            Dim ExentoComplemento As Double = Math.Min(AnlxDbO("45A").Total, Math.Max(0, LimiteVales - AnlxDbO("EX49").Total))

            vgConcepto = AnlxDbO("EX49")
            vgConcepto.Total += ExentoComplemento

            vgConcepto = AnlxDbO("EXEN")
            vgConcepto.Total += ExentoComplemento

            ' With the example above, 49 becomes 3000 + 500 = 3500, with 3257 exempt and 243
            ' taxable.
            AnlxDbO("49").Total = AnlxDbO("45").Total + AnlxDbO("45A").Total
            vgConcepto = AnlxDbO("49")
            ' 45A is counted as exempt on 49, up to the limit, while 45A itself stays fully taxable.
            vgConcepto.Exento += ExentoComplemento
            AnlxDbO("49").Gravado = AnlxDbO("49").Total - AnlxDbO("49").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_COMPLEMENTO_VALES : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 46 ignores Capturado: Cap1 is paid days at 40% of the daily wage, Cap2 days at full wage,
    ''' and Cap3 a fixed amount.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim AnlxDbO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vgTRBJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim vgConcepto As CLS_CONCEPTO

            If AnlxDbO("46").Cap1 <> 0 Then
                ' Example: SueldoDiario 500 and Cap1 3 give 500 * 0.4 * 3 = 600.
                AnlxDbO("46").Total = vgTRBJ.SueldoDiario * 0.4 * AnlxDbO("46").Cap1
            Else
                If AnlxDbO("46").Cap2 <> 0 Then
                    AnlxDbO("46").Total = vgTRBJ.SueldoDiario * AnlxDbO("46").Cap2
                Else
                    ' When all three captures are zero, Total keeps its prior value.
                    If AnlxDbO("46").Cap3 <> 0 Then
                        AnlxDbO("46").Total = AnlxDbO("46").Cap3
                    End If
                End If
            End If
            vgConcepto = AnlxDbO("PGR1")
            ' PGR1 gets 46's Total on each call, and the concept is fully taxable.
            vgConcepto.Total += AnlxDbO("46").Total
            AnlxDbO("46").Exento = 0
            AnlxDbO("46").Gravado = AnlxDbO("46").Total - AnlxDbO("46").Exento
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim AnlxDbO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vgConcepto As CLS_CONCEPTO

            ' First nonzero of Cap1, Cap2, Cap3; with all three zero, Total keeps its prior value.
            If AnlxDbO("50").Cap1 <> 0 Then
                AnlxDbO("50").Total = AnlxDbO("50").Cap1
            Else
                If AnlxDbO("50").Cap2 <> 0 Then
                    AnlxDbO("50").Total = AnlxDbO("50").Cap2
                Else
                    If AnlxDbO("50").Cap3 <> 0 Then
                        AnlxDbO("50").Total = AnlxDbO("50").Cap3
                    End If
                End If
            End If
            vgConcepto = AnlxDbO("PGR1")

            ' Added to PGR1 on each call, and fully taxable.
            vgConcepto.Total += AnlxDbO("50").Total
            AnlxDbO("50").Exento = 0
            AnlxDbO("50").Gravado = AnlxDbO("50").Total - AnlxDbO("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds to concept 51 a tax amount for the taxable part of 31, using the ISPT difference
    ''' between the wage alone and the wage plus a monthly share of 31.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ImpI_Ptu As New CLS_IMPUESTOS
        Dim ImpF_Ptu As New CLS_IMPUESTOS
        Dim FactorPtu As New CLS_IMPUESTOS
        Try
            Dim PtuD1 As Double, PtuD3 As Double
            Dim vgSUEL As Double
            Dim AnlxDbO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Days of the calendar month in which the period starts, not the period's own days; a
            ' February start in a non-leap year gives 28.
            Dim Dias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim PTU_Diario As Double
            Dim PtuAlCalculo As Double
            Dim PTU_DiasAnuales As Double
            Dim PtuCorregido As Double

            vgSUEL = mTRABAJADOR.SueldoDiario * Dias
            ' This result for the wage alone is the base that the second run is compared against.
            ImpI_Ptu.CalculoReglamento113_(vgSUEL)

            ' Only a concept 31 with Reglamento 86 gets the adjustment; any other value adds 0.
            If AnlxDbO("31").Reglamento = 86 Then   'BANDERA DE PTU
                ' Only the taxable part of 31 is used.
                PtuAlCalculo = AnlxDbO("31").Total - AnlxDbO("EX31").Total

                ' Example: 7300 / 365 * 30.4 = 608.
                PTU_DiasAnuales = PtuAlCalculo / 365 * 30.4    'SAT OFICIAL
                PTU_Diario = vgSUEL + PTU_DiasAnuales
                ImpF_Ptu.CalculoReglamento113_(PTU_Diario)
                PtuD3 = ImpF_Ptu.ISPT - ImpI_Ptu.ISPT  'DIFERENCIA DE IMPUESTOS...

                ' The share is 0 when the taxable part is 0; this guard avoids dividing by it.
                If PTU_DiasAnuales <> 0 Then
                    PtuD1 = PtuD3 / (PTU_DiasAnuales)
                    ' The ISPT difference per unit of monthly share is applied to the whole
                    ' taxable amount: 60 / 608 * 7300 is about 720.39.
                    PtuCorregido = PtuAlCalculo * PtuD1
                Else
                    PtuCorregido = 0
                End If

            Else
                PtuCorregido = 0
            End If
            ' Added, not assigned, so 51 keeps any amount already in it and a second call adds
            ' again.
            AnlxDbO("51").Total += PtuCorregido
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function
End Class
