' Computes one group of payroll concepts for a single worker and period: attendance premium,
' savings fund and its returns, savings box, grocery vouchers, disability subsidy and net
' adjustment. Every method reads and writes entries of the shared concept collection by code key.
' Totals of other concepts such as "01", "02P", "05", "20", "DVIG", "DVAC" and "DPXP" must already
' be filled when these methods run. In most methods a captured amount (the first nonzero of Cap1,
' Cap2, Cap3) replaces the calculated one. The Total is then split into Exento and Gravado, and
' several methods add it with += to accumulators such as "PGR1", "PERC" and "EXEN", so running a
' method twice on the same collection counts it twice. No method sets a return value; an exception
' shows a message box and leaves whatever was written before it.
Imports LORVAVEX.ESPIRIT.DB
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

#Region " ---> PREMIOS DE PUNTUALIDAD Y ASISTENCIA, FONACOT y OTROS ( 30 al 50 )"

    ''' <summary>
    ''' Attendance premium: any F or S absence record inside the period's cut-off dates cancels it.
    ''' Otherwise the premium is a fixed amount or a rate applied to concepts 01+02P+05+20. Worker
    ''' types starting with "S" use the Sc/Sp parameters and all other types use Cc/Cp, and the
    ''' fixed amount wins when both are set.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Ausentismos As Double, sT_Filter As String
                Dim DataRows_faltas() As DataRow

                sT_Filter = "(" & "cve146='" & mTRABAJADOR.Clave.Trim & "') and (" & "fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' " & "and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')" & " and (tipo='F' or tipo='S')"
                DataRows_faltas = gdtFALTAS.Select(sT_Filter)
                ' Only the number of matching rows matters, so a single absence of either type is
                ' enough to zero the premium below.
                Ausentismos = DataRows_faltas.Length
                ' If all three captures are zero, Total is not assigned and keeps whatever value
                ' it already had.
                If .Item("41").Capturado Then
                    If (.Item("41").Cap1 <> 0) Then
                        .Item("41").Total = .Item("41").Cap1
                    ElseIf (.Item("41").Cap2 <> 0) Then
                        .Item("41").Total = .Item("41").Cap2
                    ElseIf (.Item("41").Cap3 <> 0) Then
                        .Item("41").Total = .Item("41").Cap3
                    End If
                Else
                    If (Ausentismos >= 1) Then
                        .Item("41").Total = 0

                    Else
                        Dim valorUMAc As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Only the first character of the trimmed type is tested, so "SA" and "SB"
                        ' both take the S parameters.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            If (gPARAMS02.PremioAsistenciaSc <> 0) Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaSc
                            ElseIf (gPARAMS02.PremioAsistenciaSp <> 0) Then
                                ' Example: with 01+02P+05+20 = 5000 and PremioAsistenciaSp = 0.1,
                                ' the premium is 500.
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                            End If
                        Else
                            If (gPARAMS02.PremioAsistenciaCc <> 0) Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                            ElseIf (gPARAMS02.PremioAsistenciaCp <> 0) Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                            End If
                        End If

                        ' The test checks the fixed-amount parameters, not the branch taken, so
                        ' any Total reached here is prorated whenever either fixed amount is
                        ' nonzero. Example: 300 over Dias 15 with DVIG+DVAC+DPXP = 10 gives
                        ' 300/15*10 = 200. Dias of zero gives a non-finite Double rather than an
                        ' exception.
                        If gPARAMS02.PremioAsistenciaSc <> 0 Or gPARAMS02.PremioAsistenciaCc <> 0 Then
                            .Item("41").Total = (.Item("41").Total / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total _
                                + .Item("DPXP").Total)
                        End If
                    End If
                End If

                '============================================================
                .Item("PGR1").Total += .Item("41").Total
                ' Added after every branch, so captured amounts and zero premiums are accumulated
                ' too.
                .Item("PERC").Total += .Item("41").Total
                '============================================================
                .Item("41").Exento = 0
                ' The whole premium is taxable.
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund: the employer amount and the worker amount are each limited by a per-period
    ''' cap. The combined amount is stored in 42, 54A, 54 and EX42 and is treated as fully exempt.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim f As CLS_PERIODO = mPERIODO
                With mCONCEPTOS
                    Dim wMontoEmpresa, wMontoTrabajador, wMonto14 As Double
                    Dim dTMP As Double
                    Dim ValorUMA As Double = GetSalarioMinimo_(mTRABAJADOR, f)
                    ' Cap example: ValorUMA 100 gives 100*30*10*0.13 = 3900, halved to 1950 for
                    ' the period.
                    Dim TopeAportacion As Double = ((ValorUMA * 30) * 10) * 0.13
                    TopeAportacion = TopeAportacion / 2 'Quincenal
                    Dim DiasLaborados As Integer = f.Dias
                    Dim DiasIncapacidades As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total
                    ' Unlike concept 41, all-zero captures set the total to 0. A captured amount
                    ' bypasses the cap and the worker part entirely.
                    If .Item("42").Capturado Then
                        If (.Item("42").Cap1 <> 0) Then
                            .Item("42").Total = .Item("42").Cap1
                        ElseIf (.Item("42").Cap2 <> 0) Then
                            .Item("42").Total = .Item("42").Cap2
                        ElseIf (.Item("42").Cap3 <> 0) Then
                            .Item("42").Total = .Item("42").Cap3
                        Else
                            .Item("42").Total = 0
                        End If

                        wMontoEmpresa = .Item("42").Total
                    ElseIf mTRABAJADOR.Clave.Trim = "4682" Then
                        wMontoEmpresa = TopeAportacion
                    Else
                        ' Only the exact types "SA" and "SB" use FondoAhorroSp, and every other
                        ' type uses FondoAhorroCp; concept 41 instead checks just the first
                        ' letter.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            dTMP = gPARAMS02.FondoAhorroSp
                        Else
                            dTMP = gPARAMS02.FondoAhorroCp
                        End If

                        ' This product is used only to compare against the cap and is then
                        ' replaced. Example: SueldoDiario 400, 15 days, rate 0.13 gives 780, which
                        ' is under a cap of 1950, so the amount becomes (01+02P+20)*rate. Above
                        ' the cap it becomes cap/15 times DiasIncapacidades.
                        wMontoEmpresa = mTRABAJADOR.SueldoDiario * DiasLaborados * dTMP
                        If wMontoEmpresa <= TopeAportacion Then
                            wMontoEmpresa = (.Item("01").Total + .Item("02P").Total + .Item("20").Total) * dTMP
                        Else
                            wMontoEmpresa = TopeAportacion / 15 * DiasIncapacidades
                        End If

                        ' The worker part is concept 05 times the rate. If that exceeds the cap,
                        ' it becomes cap/DiasLaborados times the days that 05 represents at the
                        ' daily salary. Example: 05 = 20000, SueldoDiario 500, rate 0.13 gives
                        ' 2600 > 1950, so 1950/15*40 = 5200.
                        If .Item("05").Total >= 0 Then
                            wMontoTrabajador = (.Item("05").Total * dTMP)
                            If wMontoTrabajador > TopeAportacion Then
                                wMontoTrabajador = TopeAportacion / DiasLaborados * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                            End If
                        End If
                        If .Item("14").Total <> 0 Then
                            wMonto14 = (.Item("14").Total * dTMP)
                        End If
                        ' Each part is capped on its own, so the combined amount can exceed
                        ' TopeAportacion.
                        wMontoEmpresa += wMontoTrabajador
                        wMontoEmpresa += wMonto14
                    End If

                    ' Keys "54" and "54A" receive the same amount; these are also the keys that
                    ' p_44 and p_44A look up in the balances collection.
                    .Item("42").Total = wMontoEmpresa
                    .Item("54A").Total = wMontoEmpresa
                    .Item("54").Total = wMontoEmpresa
                    .Item("EX42").Total = wMontoEmpresa

                    .Item("EXEN").Total += .Item("EX42").Total
                    ' Exento equals Total, so Gravado is always 0 for this concept.
                    .Item("42").Exento = wMontoEmpresa
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' December savings fund payment: Capturado is not checked, and with no nonzero capture the
    ''' Total is left unchanged. The full amount is added to PGR1 as taxable.
    ''' </summary>
    Public Function p_42A_FONDO_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("42A").Cap1 <> 0) Then
                    .Item("42A").Total = .Item("42A").Cap1
                ElseIf (.Item("42A").Cap2 <> 0) Then
                    .Item("42A").Total = .Item("42A").Cap2
                ElseIf (.Item("42A").Cap3 <> 0) Then
                    .Item("42A").Total = .Item("42A").Cap3
                End If

                '============================================================
                .Item("PGR1").Total += .Item("42A").Total
                '============================================================
                .Item("42A").Exento = 0
                .Item("42A").Gravado = .Item("42A").Total - .Item("42A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_FONDO_AHORRO_DIC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest on the savings fund: only a captured amount sets Total, and without one Total is
    ''' left untouched. Exento and Gravado are both forced to 0 whatever the Total is.
    ''' </summary>
    Public Function p_42B_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42B")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_42B_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings box: only a captured amount sets Total. It is mirrored into EX43, added to EXEN and
    ''' treated as fully exempt.
    ''' </summary>
    Public Function p_43_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    If (.Item("43").Cap1 <> 0) Then
                        .Item("43").Total = .Item("43").Cap1
                    ElseIf (.Item("43").Cap2 <> 0) Then
                        .Item("43").Total = .Item("43").Cap2
                    ElseIf (.Item("43").Cap3 <> 0) Then
                        .Item("43").Total = .Item("43").Cap3
                    Else
                        .Item("43").Total = 0
                    End If
                End If

                .Item("EX43").Total = .Item("43").Total

                .Item("EXEN").Total += .Item("EX43").Total

                .Item("43").Exento = .Item("43").Total
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same "42A" entry as p_42A_FONDO_AHORRO_DIC_, so whichever method runs last
    ''' decides its Exento and Gravado.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker savings fund return: a captured amount, or else the balance stored under "54",
    ''' becomes the total. Without that balance the Total is unchanged. The whole amount is exempt.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento


                ' EX44 is assigned here but only added to in p_44A, so this method must run before
                ' p_44A or the employer share is overwritten.
                mCONCEPTOS.Item("EX44").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employer savings fund return: the same rules as p_44, using the "54A" balance. Its exempt
    ''' amount is added onto EX44.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento

                mCONCEPTOS.Item("EX44").Total += .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery vouchers are calculated only in month-end periods from paid days, with the exempt
    ''' part capped at the minimum-wage base times days. In other periods, and without a capture,
    ''' the voucher stays 0. The previous period is found by the date one day before this period
    ''' starts.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim f As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim fantes As CLS_PERIODO = CLS_PERIODO.GetPeriodoByFecha(f.TipoNomina, f.FechaInicial.AddDays(-1))
                Dim DiasPagados, DiasLaborados, DiasIncapacidades, DiasIntegraSueldo As Double
                DiasPagados = 0
                DiasIncapacidades = 0 'VAC
                Dim salarioMinimoTipo_cc As Double
                ' UMA_Diario applies when Aplica_Uma is "SI"; any other value uses
                ' SalarioMinimoDf.
                salarioMinimoTipo_cc = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Default exemption cap for captured or non-month-end cases. Example: 100 * 15.2 =
                ' 1520.
                Dim Integra_sueldo As Double = salarioMinimoTipo_cc * 15.2
                Integra_sueldo = Math.Round(Integra_sueldo, 0)
                Dim ValesDespensa As Double
                Dim ValeDia As Double
                If .Item("45").Capturado Then
                    If (.Item("45").Cap1 <> 0) Then
                        ValesDespensa = .Item("45").Cap1
                    ElseIf (.Item("45").Cap2 <> 0) Then
                        ValesDespensa = .Item("45").Cap2
                    ElseIf (.Item("45").Cap3 <> 0) Then
                        ValesDespensa = .Item("45").Cap3
                    Else
                        ValesDespensa = 0
                    End If
                Else
                    If f.IsMesFin Then
                        Dim mAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos()

                        'Ultimo Movimiento
                        If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And mTRABAJADOR.FechaUltimoMov >= fantes.FechaInicial And mTRABAJADOR.FechaUltimoMov <= fantes.FechaFinal Then
                            ' This absence filter also counts type P, unlike concept 41, which
                            ' counts only F and S.
                            Dim sT_Filter As String = "(" & "CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "') and (" & "fecha_ausentismo>='" & Format(mTRABAJADOR.FechaUltimoMov, "dd/MM/yyyy") & "' " & "and fecha_ausentismo<='" & Format(f.FechaCorteFinal, "dd/MM/yyyy") & "')" & " and (tipo_ausentismo='F' or tipo_ausentismo='S' or tipo_ausentismo='P')"
                            Dim DataRows_faltas() As DataRow = mAUSENTISMOS.Select(sT_Filter)
                            Dim Ausentismos As Integer = DataRows_faltas.Length
                            DiasPagados = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, f.FechaFinal) + 1 - Ausentismos
                            DiasPagados += .Item("DVAC").Total + .Item("DPXP").Total
                        Else
                            If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                                Dim sT_Filter As String = "(" & "CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "') and (" & "fecha_ausentismo>='" & Format(mTRABAJADOR.FechaUltimoMov, "dd/MM/yyyy") & "' " & "and fecha_ausentismo<='" & Format(f.FechaCorteFinal, "dd/MM/yyyy") & "')" & " and (tipo_ausentismo='F' or tipo_ausentismo='S' or tipo_ausentismo='P')"

                                Dim DataRows_faltas() As DataRow = mAUSENTISMOS.Select(sT_Filter)
                                Dim Ausentismos As Integer = DataRows_faltas.Length
                                DiasPagados = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, f.FechaFinal) + 1 - Ausentismos
                                DiasPagados += .Item("DVAC").Total + .Item("DPXP").Total
                            Else
                                Dim sT_Filter As String = "(" & "CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (" & "fecha_ausentismo>='" & Format(fantes.FechaCorteInicial, "dd/MM/yyyy") & "' " & "and fecha_ausentismo<='" & Format(f.FechaCorteFinal, "dd/MM/yyyy") & "')" & " and (tipo_ausentismo='F' or tipo_ausentismo='S' or tipo_ausentismo='P')"

                                Dim DataRows_faltas() As DataRow = mAUSENTISMOS.Select(sT_Filter)
                                Dim Ausentismos As Integer = DataRows_faltas.Length
                                ' The usual case starts from the days in the month of the period
                                ' start, minus absences from the previous period's cut-off start.
                                ' DPEND and the worker's previous DPEND are then added.
                                DiasPagados = DateTime.DaysInMonth(Year(f.FechaInicial), Month(f.FechaInicial)) - Ausentismos
                                DiasPagados += .Item("DPEND").Total + mTRABAJADOR.DPEND_anterior

                            End If
                        End If

                        ' Again only the first letter of the type selects the Sc or Cc daily
                        ' amount.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            ValeDia = gPARAMS02.ValesDespensaSc
                        Else
                            ValeDia = gPARAMS02.ValesDespensaCc
                        End If

                        Dim TotalDias As Double
                        TotalDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        '----------------------------------------------------------------------
                        If DiasPagados < 0 Then
                            ' Paid days are clamped to 0..TotalDias so the prorated amounts stay
                            ' between 0 and the full monthly value; for example, 33 computed days
                            ' in a 31-day month become 31.
                            DiasPagados = 0
                        Else
                            If DiasPagados > TotalDias Then DiasPagados = TotalDias
                        End If

                        ' Position 0101 receives a fixed 100 and type CA a prorated base of 1150.
                        ' Everyone else receives ValeDia prorated, e.g. 1000/30*20 = 666.67.
                        If (mTRABAJADOR.ClavePuesto.Trim = "0101") Then
                            ValesDespensa = 100
                        ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "CA") Then 'Trabajador Confianza eventual
                            ValesDespensa = 1150 / TotalDias * DiasPagados
                        Else
                            ValesDespensa = (ValeDia / TotalDias * DiasPagados)

                        End If

                        ' The cap is rebuilt from paid days, e.g. 100 * 20 = 2000.
                        ' DiasIncapacidades is always 0 here.
                        Integra_sueldo = salarioMinimoTipo_cc * (DiasPagados + DiasIncapacidades)

                    End If
                End If

                ' This runs after the captured branch, so at month end it overrides even a
                ' captured amount for worker 4682.
                If mTRABAJADOR.Clave.Trim = "4682" And f.IsMesFin() Then
                    Integra_sueldo = salarioMinimoTipo_cc * 30.4
                    ValesDespensa = salarioMinimoTipo_cc * 30.4
                End If
                ' Rounds to whole units, with a fraction above .5 going up and exactly .5 going
                ' down: 666.67 becomes 667 and 666.50 becomes 666.
                If (ValesDespensa - System.Convert.ToDouble(Decimal.Truncate(New Decimal(ValesDespensa)))) > 0.5 Then
                    ValesDespensa = System.Convert.ToDouble(Decimal.Add(Decimal.Truncate(New Decimal(ValesDespensa)), 1))
                Else
                    ValesDespensa = System.Convert.ToDouble(Decimal.Truncate(New Decimal(ValesDespensa)))
                End If


                .Item("45").Total = ValesDespensa

                Integra_sueldo = Math.Round(Integra_sueldo, 0)
                Dim ValesDespensa_exento As Double
                ' The exempt part is the smaller of the voucher and the rounded cap, e.g. min(667,
                ' 2000) = 667.
                ValesDespensa_exento = IIf(.Item("45").Total <= Integra_sueldo, .Item("45").Total, Integra_sueldo)
                .Item("EX49").Total = ValesDespensa_exento
                .Item("45").Exento = ValesDespensa_exento
                .Item("49").Exento = ValesDespensa_exento
                ' Gravado for 49 is derived from 49's own Total, which this method does not set.
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

            End With
        Catch ex As Exception
            ' The worker key is included in the message so the failing worker can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when Subsidio_Incap is nonzero. Cap1 is multiplied by 40% of the daily salary
    ''' (500*0.4*3 = 600), Cap2 by the full daily salary, and Cap3 is taken as the amount itself. A
    ''' parameter value of 1 makes the subsidy fully taxable, and any other nonzero value makes it
    ''' fully exempt.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If (.Item("46").Cap1 <> 0) Then
                        .Item("46").Total = (mTRABAJADOR.SueldoDiario * 0.4) * .Item("46").Cap1
                    ElseIf (.Item("46").Cap2 <> 0) Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf (.Item("46").Cap3 <> 0) Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    .Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, .Item("46").Total)
                    .Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, .Item("46").Total, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay adjustment: taken only from the first nonzero capture, otherwise Total is unchanged.
    ''' It is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If (.Item("50").Cap1 <> 0) Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf (.Item("50").Cap2 <> 0) Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf (.Item("50").Cap3 <> 0) Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                '============================================================
                .Item("PGR1").Total += .Item("50").Total
                '============================================================
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


#End Region
End Class
