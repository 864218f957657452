' Computes the payroll deduction concepts 56 through 64A for one worker and period, writing each
' result into the Total (and for concept 63 also the Saldo) of the matching entry in the concept
' collection passed in. Most methods follow one pattern: a captured amount (Cap1, or the first
' nonzero of Cap1 to Cap3) wins; otherwise the amount is derived from worker fields, the global
' parameters in gPARAMS02 and the global tables of absences, incapacities and Infonavit discounts.
' Several methods read day concepts (DVIG, DPEND, DVAC, DPXP), so those must already be totalled.
' The housing insurance method reads concept 56, so the Infonavit credit must run before it.
' Errors are caught per method and shown in a message box.
Imports System.Windows.Forms

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO


#Region "CONCEPTOS DE DEDUCCIONES"

#Region "56 - 60"

    ''' <summary>
    ''' Infonavit credit discount: the formula depends on the worker's credit type, and each branch
    ''' multiplies a daily or percentage rate by a day count. Branches that do not apply, such as a
    ''' credit granted or started after the period ends, leave Total unchanged.
    ''' </summary>
    Function d_56_CREDITO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mF As CLS_TRABAJADORc
            Dim mC As CLS_COLLECTION_CONCEPTOS
            Dim mP As CLS_PERIODO
            Dim rwDesInfonavit() As DataRow

            Dim mCuota0, mUMA, mRelativo As Double
            Dim mValorDescuento As Double = 0
            Dim m_dias As Double
            Dim mDiasX, mDiasInc As Integer
            Dim mInhabil As Integer
            'Verificar modificacion de movimiento de fecha de inicio de desc infonavit = Reingreso y/o alta
            Dim mFiltro As String
            Dim dRow As DataRow()
            Dim mCont As Integer = 0
            Dim mIncap As Integer = 0
            Dim gIsReingreso As Boolean = False
            Dim pm_0, pm_1, pm_3, pm_4 As Double
            Dim mDiasTram As Double
            Dim faltas As Double
            Dim diasreales As Double
            Dim diasENTRADAS As Integer
            mF = mTRABAJADOR : mC = mCONCEPTOS : mP = mPERIODO
            mDiasX = mP.Dias
            mDiasX = 15
            mDiasInc = Date.DaysInMonth(mP.FechaInicial.Year, mP.FechaInicial.Month)
            '<-----------------------------------DIAS TRABAJADO
            m_dias = mF.DiasTrabajados - mC("DVAC").Total

            '<-----------------------------------DIAS INCAPACIDAD
            diasENTRADAS = CInt(mC("DVIG").Total)
            'ANALIZA SI EL CREDITO ES DIFERIDO Y SI REALIZA LAS ENTRADAS EN ESTE PERIODO
            '<-----------------------------------CONCEPTO PRINCIPAL

            If mC("56").Capturado = True Then 'FUE CAPTURADO
                ' A captured amount is taken from Cap1 as is, even when it is zero.
                mC("56").Total = mC("56").Cap1
            Else
                ' Movement type 1 computes nothing, so Total keeps whatever value it already had.
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                Else

                    ' Each matching absence row of type F, S, P or X counts as one day; dates
                    ' enter the filter text as dd/MM/yyyy.
                    mFiltro = "(cve146='" & mF.Clave & "') and (fha194>='" & Format(mP.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mP.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                    dRow = gdtFALTAS.Select(mFiltro)
                    mCont = dRow.Length
                    mFiltro = "(CLAVE_TRABAJADOR = '" & mF.Clave & "') and (fecha>='" & Format(mP.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mP.FechaCorteFinal, "dd/MM/yyyy") & "')"
                    dRow = gdtINCAPACIDADES.Select(mFiltro)
                    mIncap = dRow.Length

                    If (mF.UltimoMovimiento = "A" Or mF.UltimoMovimiento = "R") And (mF.FechaUltimoMov >= mP.FechaInicial And mF.FechaUltimoMov <= mP.FechaFinal) Then
                        gIsReingreso = True
                    End If

                    ' Types 1 and 4 are a percentage of the integrated daily salary.
                    If mF.TipoCredito = 1 Or mF.TipoCredito = 4 Then
                        'VERIFICAMOS LA FECHA DE OTORGAMIENTO

                        If mF.FechaOtorgamiento <= CDate("30/1/1998") Then
                            ' For credits granted on or before the cutoff in the check above, the
                            ' worker's salary is expressed as a multiple of the UMA or the minimum
                            ' wage, depending on the concept's AplicaUma flag.
                            mUMA = IIf(mC("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            mRelativo = mF.SueldoIntegrado / mUMA
                            ' The range is open below and closed above, so a ratio exactly on a
                            ' lower bound falls into the previous row. Example: 500 / 100 = 5
                            ' matches a row with 4 < 5 <= 5.
                            rwDesInfonavit = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mRelativo & " AND Rango_superior >= " & mRelativo)
                            If rwDesInfonavit.Length > 0 Then
                                ' Credit values 20, 25 and 30 select the table column of the same
                                ' name; any other value is used as the percentage itself. If no
                                ' row matches, the rate stays 0 and Total becomes 0.
                                If mF.ValorCredito = 20 Then
                                    mValorDescuento = rwDesInfonavit(0)("20%")
                                ElseIf mF.ValorCredito = 25 Then
                                    mValorDescuento = rwDesInfonavit(0)("25%")
                                ElseIf mF.ValorCredito = 30 Then
                                    mValorDescuento = rwDesInfonavit(0)("30%")
                                Else
                                    mValorDescuento = mF.ValorCredito
                                End If
                            End If
                            ' Example: rate 20, integrated salary 500, days 15 (DVIG + DPEND +
                            ' DVAC + DPXP) gives 20 * 500 * 15 / 100 = 1500.
                            mC("56").Total = (mValorDescuento * (mF.SueldoIntegrado * (diasENTRADAS + mC("DPEND").Total + mC("DVAC").Total + mC("DPXP").Total))) / 100
                        Else
                            ' Credits granted after the cutoff skip the table and apply
                            ' ValorCredito directly as the percentage.
                            mC("56").Total = (mF.ValorCredito * (mF.SueldoIntegrado * (diasENTRADAS + mC("DPEND").Total + mC("DVAC").Total + mC("DPXP").Total))) / 100
                        End If

                    ElseIf mF.TipoCredito = 2 Then

                        If mF.FechaOtorgamiento < mP.FechaInicial Then
                            ' Type 2 is a fixed amount: twice ValorCredito spread over the
                            ' bimester's days. Example: 1000 * 2 / 61 * 15 days ≈ 491.80.
                            mC("56").Total = mF.ValorCredito * 2 / mP.Dias_Bim * (diasENTRADAS + mC("DPEND").Total + mC("DVAC").Total + mC("DPXP").Total)

                        ElseIf mF.FechaOtorgamiento >= mP.FechaInicial And mF.FechaOtorgamiento <= mP.FechaFinal Then
                            ' When the grant falls inside the period, only the days from the grant
                            ' date to the period end are counted, inclusive. Example: granted on
                            ' day 10 of a period ending on day 15 gives 6 days.
                            m_dias = DateDiff(DateInterval.Day, mF.FechaOtorgamiento, mP.FechaFinal) + 1
                            mCont = 0 : mIncap = 0
                            ' Absences and incapacities are recounted from the grant date, so only
                            ' those after the credit began reduce the days.
                            mFiltro = "(cve146='" & mF.Clave & "') and (fha194>='" & Format(mF.FechaOtorgamiento, "dd/MM/yyyy") & "' and fha194<='" & Format(mP.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                            dRow = gdtFALTAS.Select(mFiltro)
                            mCont = dRow.Length
                            mFiltro = "(CLAVE_TRABAJADOR = '" & mF.Clave & "') and (fecha>='" & Format(mF.FechaOtorgamiento, "dd/MM/yyyy") & "' and fecha<='" & Format(mP.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            dRow = gdtINCAPACIDADES.Select(mFiltro)
                            mIncap = dRow.Length
                            m_dias = m_dias - (mIncap + mCont)

                            ' This partial-period formula adds pending and vacation days but not
                            ' DPXP.
                            mC("56").Total = mTRABAJADOR.ValorCredito * 2 / mP.Dias_Bim * (m_dias + mC("DPEND").Total + mC("DVAC").Total)

                        End If

                    ElseIf mF.TipoCredito = 3 Then
                        ' Type 3 multiplies by a factor: the configured FactorSubcidio when
                        ' positive, otherwise the daily UMA or minimum wage.
                        If gPARAMS02.FactorSubcidio > 0 Then


                            pm_1 = gPARAMS02.FactorSubcidio
                            mC("56").Total = (pm_1 * mTRABAJADOR.ValorCredito * 2 / mP.Dias_Bim) * (diasENTRADAS + mC("DPEND").Total + mC("DVAC").Total + mC("DPXP").Total)
                        Else
                            mCuota0 = IIf(mC("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Example: 100 * 5 * 2 / 61 * 15 days ≈ 245.90.
                            mC("56").Total = (mCuota0 * mTRABAJADOR.ValorCredito * 2 / mP.Dias_Bim) * (diasENTRADAS + mC("DPEND").Total + mC("DVAC").Total + mC("DPXP").Total)


                        End If

                    Else
                        ' Any other type is charged only in the period where the credit starts,
                        ' counting days from the start date to the period end, inclusive.
                        If mF.FechaIniciaCredito >= mP.FechaInicial And mF.FechaIniciaCredito <= mP.FechaFinal Then
                            m_dias = DateDiff(DateInterval.Day, mF.FechaIniciaCredito, mP.FechaFinal) + 1
                            'ANALIZA FALTAS

                            mCont = 0 : mIncap = 0
                            mFiltro = "(cve146='" & mF.Clave & "') and (fha194>='" & Format(mF.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mP.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                            dRow = gdtFALTAS.Select(mFiltro)
                            mCont = dRow.Length
                            mFiltro = "(CLAVE_TRABAJADOR = '" & mF.Clave & "') and (fecha>='" & Format(mF.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(mP.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            dRow = gdtINCAPACIDADES.Select(mFiltro)
                            mIncap = dRow.Length
                            m_dias = m_dias - (mIncap + mCont)

                            ' Only the net days remaining after absences and incapacities are
                            ' charged here; no pending, vacation or DPXP days are added.
                            mC("56").Total = (mTRABAJADOR.ValorCredito * 2 / mP.Dias_Bim) * (m_dias)

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' A failure only shows a message box; Total keeps any value assigned before the error.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Infonavit adjustment: takes the first nonzero of Cap1, Cap2 and Cap3, whatever the Capturado
    ''' flag says; if all three are zero, Total is left unchanged.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then : .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then : .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then : .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance: takes a captured amount, or else charges the configured policy premium in
    ''' bimester steps. The premium is charged only when concept 56 produced a discount in this run.
    ''' </summary>
    Function d_56B_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mF As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
            'ES CAPTURADO
            If mC("56B").Capturado = True Then
                ' The first nonzero captured field wins; if all are zero, Cap1 (zero) is written.
                If mC("56B").Cap1 <> 0 Then
                    mC("56B").Total = mC("56B").Cap1
                ElseIf mC("56B").Cap2 <> 0 Then
                    mC("56B").Total = mC("56B").Cap2
                ElseIf mC("56B").Cap3 <> 0 Then
                    mC("56B").Total = mC("56B").Cap3
                Else
                    mC("56B").Total = mC("56B").Cap1
                End If

            Else
                'NO ES CAPTURADO
                'EL SEGURO DE VIVIENDA SE ANALIZA SI LA CIFRA SE ENCUENTRA POR DEBAJO DEL MENSUAL, DEL BIMESTRAL
                'SI LA CIFRA ESTA POR DEBAJO DEL BIMESTRAL Y ES EL FIN DE BIMESTRE SE PAGA LO QUE FALTE
                'SI ES EL FIN DE BIMESTRE SE PAGA POR DEBAJO DEL BIMESTRAL SE PAGA LO QUE FALTE

                If mC("56").Total <> 0 Then
                    ' The bimestral accumulation comes from the annual collection; once it reaches
                    ' the policy amount, nothing more is charged.
                    If mA("56B").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If mP.IsBimestreFin = True Then
                            ' At the end of the bimester only the missing part is charged.
                            ' Example: policy 15, accumulated 10 gives 5.
                            mC("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mA("56B").AcumuladoBimestral
                        ElseIf mP.IsBimestreInicio = True Then
                            ' At the start of the bimester the full premium is charged, regardless
                            ' of the accumulated amount.
                            mC("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            mC("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mA("56B").AcumuladoBimestral
                        End If
                    Else
                        mC("56B").Total = 0
                    End If
                Else
                    mC("56B").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FONACOT: Cap1 is used when nonzero or when the concept is flagged as captured, so a captured
    ''' zero yields 0. Otherwise Cap2, then Cap3, is used; if all are zero, Total is left unchanged.
    ''' </summary>
    Function d_57_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("57").Cap1 <> 0 Or .Item("57").Capturado = True Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf .Item("57").Cap2 <> 0 Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf .Item("57").Cap3 <> 0 Then
                    .Item("57").Total = .Item("57").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues: a captured Cap1 (or 0) wins. Otherwise worker types SA and SB get the configured
    ''' fixed amount, and other types keep their current Total. Overridable, so a derived class may
    ''' replace the rule.
    ''' </summary>
    Overridable Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado = True Then
                    If .Item("58").Cap1 <> 0 Then : .Item("58").Total = .Item("58").Cap1
                    Else : .Item("58").Total = 0
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union enrollment fee, charged once when a new hire of type SA or SB enters.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado = True Then
                    If .Item("58A").Cap1 <> 0 Then : .Item("58A").Total = .Item("58A").Cap1
                    Else : .Item("58A").Total = 0
                    End If
                Else
                    ' AndAlso guards ToUpper against a missing movement. The hire condition holds
                    ' if the "A" movement date lies inside the period, or if pending days (DPEND)
                    ' exist, which covers hires paid later.
                    If mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") _
                        And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or .Item("DPEND").Total > 0) Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extraordinary union dues: a captured Cap1 (or 0) wins. Otherwise any worker type whose
    ''' trimmed value starts with "S" gets a fixed 2.5, and others keep their current Total.
    ''' </summary>
    Overridable Function d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58B").Capturado = True Then
                    If .Item("58B").Cap1 <> 0 Then : .Item("58B").Total = .Item("58B").Cap1
                    Else : .Item("58B").Total = 0
                    End If
                Else
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        .Item("58B").Total = 2.5
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Meal deduction for workers whose daily salary exceeds a threshold tied to the UMA or the
    ''' minimum wage. The absence helper is called before the captured check, so any error it raises
    ''' skips the whole calculation.
    ''' </summary>
    Function d_59_ALIMENTOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim diasfaltas = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
            Dim fcomedor = (diasfaltas * 0.1666)

            Dim mUMA, mMontoComedor, mDiasComedor As Double
            Const mMultiplicador As Double = 2
            mUMA = IIf(mCONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Threshold is 2.4 times the base: with a base of 100, the threshold is 240.
            mMontoComedor = mUMA * mMultiplicador * 1.2

            If mC("59").Capturado = True Then 'FUE CAPTURADO
                If mC("59").Cap1 <> 0 Then
                    mC("59").Total = mC("59").Cap1
                Else
                    mC("59").Total = 0
                End If
            Else
                If mT.TipoTrabajador.Trim <> "SB" And mT.TipoTrabajador.Trim <> "CE" Then 'EVENTUAL DE CONFIANZA
                    ' The deduction also requires the global DescuentoComedor switch; types SB and
                    ' CE are never charged automatically.
                    If mT.SueldoDiario > mMontoComedor AndAlso gPARAMS02.DescuentoComedor = True Then
                        mDiasComedor = mC("DVIG").Total + mC("DPEND").Total
                        ' 20% of the base per paid day: base 100 with 12 DVIG and 3 DPEND days
                        ' gives 20 * 15 = 300.
                        mC("59").Total = (mUMA * 0.2) * mDiasComedor
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union life insurance: captured values use the first nonzero Cap field. Uncaptured SA and SB
    ''' workers get the configured amount, and every other type is set to 0. Overridable.
    ''' </summary>
    Overridable Function d_60_SEG_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado = True Then
                    If .Item("60").Cap1 <> 0 Then : .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then : .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then : .Item("60").Total = .Item("60").Cap3
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        .Item("60").Total = gPARAMS02.SeguroVidaSindicato

                    Else
                        .Item("60").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Confidence-staff life insurance: takes the first nonzero of Cap1 to Cap3, ignoring the
    ''' Capturado flag; if all are zero, Total is unchanged.
    ''' </summary>
    Function d_60A_SEG_VIDA_CONFI_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then : .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then : .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then : .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing compensation deduction: same first-nonzero capture rule, with no computed
    ''' fallback.
    ''' </summary>
    Function d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then : .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then : .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then : .Item("60B").Total = .Item("60B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Check payment: same first-nonzero capture rule; nothing is computed from the worker.
    ''' </summary>
    Function d_61_PAGO_X_CHEQUE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mF As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then : .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then : .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then : .Item("61").Total = .Item("61").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund loan: Cap1 if nonzero, otherwise 0. The Capturado flag and the balances
    ''' collection are not consulted.
    ''' </summary>
    Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            If mCONCEPTOS("62").Cap1 <> 0 Then : mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1
            Else : mCONCEPTOS("62").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-box loan: when not captured, the installment and the remaining balance are built
    ''' from the worker's concept-63 balance records.
    ''' </summary>
    Function d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Dim aSaldo As CLS_SALDOS
        Dim vSALDO As Double

        Try

            If mCONCEPTOS("63").Capturado = True Then
                If mCONCEPTOS("63").Cap1 <> 0 Then : mCONCEPTOS("63").Total = mCONCEPTOS("63").Cap1
                Else : mCONCEPTOS("63").Total = 0
                End If
            Else
                ' Both are reset first, so with no balances collection or no concept-63 record the
                ' result is 0 and 0.
                mCONCEPTOS("63").Total = 0
                mCONCEPTOS("63").Saldo = 0
                If mSALDOS IsNot Nothing Then
                    For Each aSaldo In mSALDOS
                        If aSaldo.ClaveConcepto = "63" Then
                            ' The installment is the full Descuento while the balance exceeds it;
                            ' otherwise the whole remaining Saldo is charged as the final payment.
                            ' Example: Saldo 1000 and Descuento 300 give Total 300 and Saldo 700,
                            ' while Saldo 200 gives Total 200 and Saldo 0.
                            vSALDO = aSaldo.Saldo - aSaldo.Descuento
                            mCONCEPTOS("63").Total += IIf(vSALDO > 0, aSaldo.Descuento, aSaldo.Saldo)
                            ' With several concept-63 balances, the installments and the
                            ' remainders add up.
                            mCONCEPTOS("63").Saldo += IIf(vSALDO > 0, vSALDO, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings box: only a captured value is applied (Cap1 or 0); when not captured, Total is left
    ''' as it is.
    ''' </summary>
    Function d_64_CAJA_DE_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS("64").Capturado = True Then
                If mCONCEPTOS("64").Cap1 <> 0 Then : mCONCEPTOS("64").Total = mCONCEPTOS("64").Cap1
                Else : mCONCEPTOS("64").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' December savings box: same rule, only a captured Cap1 (or 0) is written; otherwise Total is
    ''' untouched.
    ''' </summary>
    Function d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado = True Then
                    If .Item("64A").Cap1 <> 0 Then : .Item("64A").Total = .Item("64A").Cap1
                    Else : .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

#End Region


#End Region

End Class
