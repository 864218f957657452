' Computes individual payroll concepts for one worker and one period, each keyed by a string code
' in the shared mCONCEPTOS collection. Each method either takes captured inputs (Cap1 to Cap3) or
' derives an amount from the daily wage, the minimum wage, day counters stored as other concepts,
' absence rows or saved balances, then sets Total, Exento and Gravado on that concept. Several
' methods add their taxable or exempt part to running accumulators (PGR1, PGR2, PGR3, EXEN) with
' +=, so each must run only once per calculation. Call order matters where one method reads or
' clears another's result: p_41 clears concept 40, p_44Z consumes 44, 44A and 28, and the
' liquidation methods read 54 and 71. Every method catches its own exceptions, shows them in a
' message box and carries on, so values written before a failure stay in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes concept 30 as days times daily wage. It then splits the amount into an exempt part
    ''' and a taxable remainder. The exempt part is capped at 30 minimum-wage days, less what EX30
    ''' has already accumulated this year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------------------------------
        '-----------Parte Exenta MAYOR A 30 Dias de salario minimo--------------
        '----------------------------------------------------------------------------------
        Try
            '----------------------------------------------------------------
            '-------------Cap1 Son los dias de Aguinaldo-------------------
            'C=CP.SUELDO_DIARIO*GRUPODIAS!AGUI
            '--------------------------------------------
            With mCONCEPTOS
                '-------------Cap1 Son los dias de Aguinaldo-------------------
                If .Item("30").Capturado Then
                    ' When captured, Cap1 is read as a day count and Cap2 as a ready amount; Cap1
                    ' wins if both are non-zero.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' Without capture Cap1 is still used as the day count, so a zero Cap1 gives a
                    ' zero total.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                '----------------------------------------------------------------
                '-------------Obtiene la parte que debe quedar EXENTA-----------
                Dim Ax2 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                ' Subtracting the exempt amount already accumulated under EX30 this year keeps the
                ' yearly allowance from being granted again on a later payment.
                Ax2 -= mANUALES.Item("EX30").AcumuladoAnual
                ' Floors the remaining allowance at zero once the annual exemption is used up.
                ' Example: minimum wage 100 gives 3000; with 1000 already exempt, 2000 remains.
                Ax2 = IIf(Ax2 < 0, 0, Ax2)
                '-------------Obtiene la parte que debe quedar EXENTA-----------
                If .Item("30").Total > Ax2 Then
                    ' Over the allowance: continuing the example, a total of 2500 gives EX30 2000,
                    ' adds 500 to PGR2, and sets Exento 2000 and Gravado 500.
                    .Item("EX30").Total = Ax2
                    ' PGR2 is accumulated, not assigned, so it collects taxable parts from several
                    ' concepts; running this method twice adds the excess twice.
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = Ax2
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Within the allowance the whole amount is exempt, so PGR2 gains zero and
                    ' Gravado ends at zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            ' The error is shown and swallowed; any of Total, EX30 or PGR2 already written before
            ' the failure keep their new values.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits concept 31 into an exempt part of up to 15 minimum-wage days and a taxable excess
    ''' added to PGR3. Unlike concept 30, no exemption already accumulated this year is subtracted.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------------------------------
        '-----------Parte Exenta MAYOR A 15 Dias de salario minimo--------------
        '----------------------------------------------------------------------------------
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Captured amounts come from the first non-zero of Cap1, Cap2 and Cap3;
                        ' when not captured, Total keeps whatever value it already held.
                        If .Item("31").Capturado Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If

                        Dim Ax2 As Double
                        ' Example: a minimum wage of 100 gives an allowance of 1500.
                        Ax2 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        ' With the 1500 allowance, a total of 2000 sets EX31 and Exento to 1500,
                        ' Gravado to 500 and adds 500 to PGR3; a total of 1200 is fully exempt and
                        ' adds nothing.
                        If .Item("31").Total > Ax2 Then
                            .Item("EX31").Total = Ax2
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = Ax2
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 31A is entirely taxable: its total is added to PGR2 and Exento is forced to zero.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PGR2(31A)=GR5(73)  & GRUPOMP.DPOR|.DV end    '' *GRUPOMP.GOZA
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    ' A non-zero Cap3 is a direct amount and takes priority; otherwise Cap1 times
                    ' Cap2 is used, e.g. 10 and 150 give 1500, and either one being zero gives
                    ' zero.
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                ' Runs whether or not the concept was captured, so an uncaptured 31A adds whatever
                ' Total it already held.
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is fully taxable. Captured totals come from Cap1, then Cap2, else zero, and the
    ''' total is added to PGR2 in every case.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 40 from paid days times a rate chosen by worker category. It drops the
    ''' amount to zero when DIASR reaches 3 or any F or S absence row falls in the period.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim Ax1, Ax2, Ax3, Ax5, Ax6, Ax7 As Double
                    Dim Ax4 As Integer
                    Dim FALTAS_999 As DataRow()
                    Dim cADENA As String
                    Ax1 = gPARAMS02.SalarioMinimoDf
                    With mCONCEPTOS.Item("40")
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
                            ' Filters the global absence table by worker key, by dates within the
                            ' period and by type R; the dates are written into the filter as
                            ' day/month/year text.
                            cADENA = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                     "and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' " & _
                                     "and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') " & _
                                     "and (tipo ='R')"
                            FALTAS_999 = gdtFALTAS.Select(cADENA)
                            Ax2 = FALTAS_999.Length
                            cADENA = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                     "and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' " & _
                                     "and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') " & _
                                     "and (tipo IN ('F','S'))"
                            ' Counts type F or S rows for the worker in the period; any single one
                            ' cancels the computed amount further down.
                            FALTAS_999 = gdtFALTAS.Select(cADENA)
                            Ax4 = FALTAS_999.Length
                            '        parametro_A = SP.SUELDO_DIARIO[CLnP.CLAVE] * (GRUPODIAS!DVIG + _
                            '                 GRUPODIAS!DVAC + GRUPODIAS!DIASC - GRUPODIAS!DAUS)
                            Ax5 = mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total - mCONCEPTOS.Item("DAUS").Total)
                            '        PREMIO = IIF(CLnP.CateF = "C", parametro_A * PP.PRE_PUN_CP, _
                            '                 parametro_A * PP.PRE_PUN_SP)
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                ' Category factor C takes the Cp rate and anything else takes the
                                ' Sp rate. Example: daily wage 200 with DVIG 15, DVAC 0, DIASC 0
                                ' and DAUS 1 gives a base of 2800; a rate of 0.1 gives 280.
                                .Total = Ax5 * gPARAMS02.PremioPuntualidadCp
                            Else
                                .Total = Ax5 * gPARAMS02.PremioPuntualidadSp
                            End If
                            '''''MAXIMO 3 retardos
                            Ax3 = Ax2 / 3
                            '        NO_RETAR = IIF(GRUPODIAS!DIASR >= 3,1,IIF(AUS != 0,1,0))
                            If mCONCEPTOS.Item("DIASR").Total >= 3 Or Ax4 > 0 Then
                                '        PREMIO = IIF(NO_RETAR==1,0,PREMIO)
                                .Total = 0
                            End If
                        End If
                        ' Both captured and computed amounts are fully taxable. The zeroing for 3
                        ' or more DIASR days or an F/S row sits only in the computed path, so a
                        ' captured amount is never cancelled here.
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With 'PERIODO

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 41 the same way as concept 40 but with the attendance rates. It cancels
    ''' both 41 and 40 when DIASR reaches 4 or an F/S row is found.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim Ax1, Ax2, Ax3, Ax5, Ax6 As Double
                    Dim Ax4 As Integer
                    Dim FALTAS_999 As DataRow()
                    Dim cADENA As String
                    Ax1 = gPARAMS02.SalarioMinimoDf

                    With mCONCEPTOS.Item("41")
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
                            cADENA = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                     "and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' " & _
                                     "and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') " & _
                                     "and (tipo ='R')"
                            FALTAS_999 = gdtFALTAS.Select(cADENA)
                            Ax2 = FALTAS_999.Length
                            cADENA = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                     "and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' " & _
                                     "and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') " & _
                                     "and (tipo IN ('F','S'))"
                            FALTAS_999 = gdtFALTAS.Select(cADENA)
                            ' Ax4 is filled only in the computed path; for a captured 41 it stays
                            ' zero, so only the DIASR test can cancel it.
                            Ax4 = FALTAS_999.Length
                            '        parametro_A = SP.SUELDO_DIARIO[CLnP.CLAVE] * (GRUPODIAS!DVIG + _
                            '                 GRUPODIAS!DVAC + GRUPODIAS!DIASC - GRUPODIAS!DAUS)
                            Ax5 = mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total - mCONCEPTOS.Item("DAUS").Total)
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Total = Ax5 * gPARAMS02.PremioAsistenciaCp
                            Else
                                .Total = Ax5 * gPARAMS02.PremioAsistenciaSp
                            End If
                        End If
                        '''''MAXIMO 4 faltas
                        Ax3 = Ax2 / 4
                        ' This check sits outside the capture branch, so it also zeroes captured
                        ' amounts. Example: DIASR 4 with no F/S rows zeroes 41 and 40, while DIASR
                        ' 3 keeps both.
                        If mCONCEPTOS.Item("DIASR").Total >= (4) Or Ax4 > 0 Then
                            .Total = 0
                            ' Clearing concept 40 only lasts if p_40_PremioPuntualidad ran before
                            ' this method; running it afterwards would set 40 again. Concept 40's
                            ' Exento is left as it is.
                            mCONCEPTOS.Item("40").Total = 0
                            mCONCEPTOS.Item("40").Gravado = 0
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With

            End With


        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the savings-fund concept 42 and caps it at half of 13% of ten months of minimum
    ''' wage. All of it is booked as exempt in EX42 and added to the EXEN accumulator.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim Ax_Dias_VES As Double = 0
        Dim Ax_Dias_BAJ As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim Ax1, Ax2, Ax3, Ax5, Ax6, Ax7 As Double
                        Dim Ax4 As Integer
                        Dim FALTAS_999 As DataRow()
                        Dim cADENA As String
                        Ax2 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        'FA = CP.SUELDO_DIARIO[CLnP.CLAVE] * 30.4166 * 10 * 0.13 / 2
                        Ax7 = Ax2 * 30.4166 * 10 * 0.13
                        ' Example cap: a minimum wage of 100 gives 100 × 30.4166 × 10 × 0.13 =
                        ' 3954.158, halved to 1977.079.
                        Ax7 /= 2
                        Ax4 = mPERIODO.Dias
                        ' In captured mode only Cap1 is read, as an amount; Cap2 and Cap3 play no
                        ' part here.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                Ax5 = mCONCEPTOS.Item("42").Total
                            Else
                                Ax5 = 0
                                mCONCEPTOS.Item("42").Total = Ax5
                            End If
                            ' In calculation mode F, a concept not flagged IsFiniquito is wiped,
                            ' including its captures and the Capturado flag, so the entry no
                            ' longer reads as captured.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                Ax5 = 0
                                mCONCEPTOS.Item("42").Cap1 = Ax5
                                mCONCEPTOS.Item("42").Cap2 = Ax5
                                mCONCEPTOS.Item("42").Cap3 = Ax5
                                mCONCEPTOS.Item("42").Total = Ax5
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            ' These Exento and Gravado values are overwritten below once the cap
                            ' has been applied.
                            .Item("42").Exento = Ax5
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        Else
                            '        DVC = GRUPODIAS!DVIG + GRUPODIAS!DVAC + GRUPODIAS!SEPD
                            'PGR2(42)=      V1=IF(.DVIG|GR6(09)>=30.4166,0,.DVIG|GR6(09)) + GRUPODIAS!DVAC|.VAc + GRUPODIAS!SEPD|.SEPD
                            'FP = GRUPODIAS!DVAC + GRUPODIAS!DIASC + GRUPODIAS!DPEND + GRUPODIAS!DDESC + GRUPODIAS!SEPD
                            'PGR2(42)=      v2=IF(.DVIG|GR6(09)>=30.4166,0,.DVAc|GR6(10)) + .DIASC|.DIASC + .DPEND|.DPEND + .DDESC|.DDESC + GRUPODIAS!SEPD|.SEPD
                            '        DC = GRUPODIAS!DVIG + GRUPODIAS!DVAC + GRUPODIAS!DIASC - GRUPODIAS!DAUS
                            Ax1 = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            Ax_Dias_VES = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("DDESC").Total + .Item("SEPD").Total
                            Ax_Dias_BAJ = .Item("DAUS").Total

                            ' Counted days are DVIG + DVAC + DIASC − DAUS, floored at zero just
                            ' below.
                            Ax1 = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total - Ax_Dias_BAJ
                            If Ax1 <= 0 Then
                                Ax1 = 0
                            End If
                            '        PF = IIF(MID(SP.TIPO_TRAB[CLnP.CLAVE],1,1) = "S", PF_SP, PF_CP)
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                ' A worker type starting with S takes the Sp rate and any other
                                ' type takes the Cp rate.
                                Ax6 = gPARAMS02.FondoAhorroSp
                            Else
                                Ax6 = gPARAMS02.FondoAhorroCp
                            End If
                            '        FO = SP.SUELDO_DIARIO[CLnP.CLAVE] * DC * PF
                            Ax5 = mTRABAJADOR.SueldoDiario * Ax1 * Ax6
                            ' In the computed path Cap1 stores the day count rather than an
                            ' amount. Example: daily wage 300, 15 days and rate 0.13 give 585.
                            .Item("42").Cap1 = Ax1
                            .Item("42").Total = Ax5
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                Ax5 = 0
                                mCONCEPTOS.Item("42").Cap1 = Ax5
                                mCONCEPTOS.Item("42").Cap2 = Ax5
                                mCONCEPTOS.Item("42").Cap3 = Ax5
                                mCONCEPTOS.Item("42").Total = Ax5
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                        End If
                        ' Both paths end here. With the 1977.079 cap, 585 passes unchanged, while
                        ' 2500 would be cut to 1977.079.
                        If Ax5 > Ax7 Then
                            Ax5 = Ax7
                        End If
                        .Item("42").Total = Ax5
                        .Item("EX42").Total = Ax5
                        ' EXEN is accumulated with +=, so each run adds the capped amount again;
                        ' Gravado always ends at zero because Exento equals Total.
                        .Item("EXEN").Total += .Item("EX42").Total
                        .Item("42").Exento = Ax5
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 42A takes only captured amounts, using the first non-zero of Cap1 to Cap3; when
    ''' uncaptured it keeps its prior Total. Exento and Gravado are both zero, so the total counts
    ''' as neither.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    ''' <summary>
    ''' Concept 43 is read from Cap1, Cap2, Cap3 without checking Capturado. If all three are zero,
    ''' the previous Total stays and is still added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 44 comes from its captures or, when not captured, from the balance stored under key
    ''' 54 in mSALDOS. With no such balance, Total is left unchanged.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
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
                        ' The Nothing check skips workers who have no 54 balance.
                        If mSALDOS.Item("54") IsNot Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                        End If
                    End If
                    ' Both parts are left at zero; p_44Z_LIQFAEMPTRAB_ later reads this Total and
                    ' then clears it.
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the concept 44 method, but fills 44A from the balance stored under key 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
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
                        End If
                    End If
                    .Exento = 0
                    .Gravado = 0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes to concept 43, the same entry p_43_ValesGasolina_ fills, so whichever of the two runs
    ''' last decides its Total. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' The uncaptured total is the annual accumulation of concept 54 minus half of
                    ' concept 71's total; e.g. 10000 and 2000 give 9000, and a 71 total above
                    ' twice the accumulation gives a negative amount.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 43A uses the same formula as concept 43, reading concepts 54 and 71, not 54A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44Z gathers 44, 44A and 28 into one amount and then zeroes those three. It must
    ''' therefore run after the methods that set them and before anything else reads them.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captures take the first non-zero Cap; with all three zero there is no fallback,
                ' and Total keeps its prior value.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 of 5000, 44A of 5000 and 28 of 300 give 10300.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' This zeroing also runs for a captured 44Z, so the three source amounts are
                ' dropped rather than added to the captured figure.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                ' Like its sources, the combined amount is counted as neither exempt nor taxable.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function


End Class
End Namespace
