' Calculates payroll concepts for one worker and period: attendance and productivity bonuses,
' savings-fund contributions, interest, refunds and liquidations. Every method reads and writes
' entries of the shared concepts collection by code. When a concept is marked as captured, its
' manual values (Cap1, Cap2, Cap3) usually override the formula; otherwise the value is derived
' from other concepts, worker data or global parameters. Most methods then set Exento and Gravado
' and add the total to aggregate concepts such as PGR1, EXEN or EX44. Call order matters: 41C
' writes 40B, 41B reads 40B's Cap1, and 44Z sums 44, 44A and 28 and then zeroes them. The methods
' return no value; callers rely only on their side effects.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Data
Imports System.Windows.Forms

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO
#Region " Definiciones de Conceptos "

    ''' <summary>
    ''' Computes the 41A attendance bonus and adds company 012 month-end bonuses by position code.
    ''' Example: a captured Cap2 of 0 and Cap1 of 200, with characters 5 to 7 of the position code
    ''' equal to "610", gives 200 + 150 = 350.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' A nonzero Cap2 takes priority over Cap1. If the concept is not captured,
                        ' Total keeps whatever value it already had before this call.
                        If mCONCEPTOS.Item("41A").Capturado Then
                            If mCONCEPTOS.Item("41A").Cap2 <> 0 Then
                                mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                            Else
                                mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                            End If
                        End If
                        ' The With mPERIODO block makes .IsMesFin refer to the period, so these
                        ' amounts are added only in a month-end period for company 012.
                        If mTRABAJADOR.ClaveCompania.Trim = "012" And .IsMesFin Then
                            ' Mid takes characters 5 to 7 of the trimmed position code. A code
                            ' shorter than 5 characters yields an empty or short string, so it
                            ' matches no group and gets no extra amount.
                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or _
                            Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or _
                            Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                                mCONCEPTOS.Item("41A").Total += 100
                            End If
                            ' The three groups test different codes, so at most one of the +100,
                            ' +150 or +80 increments applies to a worker.
                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or _
                            Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                                mCONCEPTOS.Item("41A").Total += 150
                            End If
                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or _
                            Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or _
                            Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or _
                            Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or _
                            Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or _
                            Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                                mCONCEPTOS.Item("41A").Total += 80
                            End If
                        End If
                        ' 53E receives the final 41A total, including any month-end increment,
                        ' before 41A is added into the PGR1 aggregate.
                        mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41A").Total
                        mCONCEPTOS.Item("41A").Exento = 0
                        ' Exento is forced to zero, so the whole bonus is taxable (Gravado equals
                        ' Total).
                        mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown. Steps already applied to the concepts
            ' stay in place, and the steps after the failure are skipped.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the 41B perfect-attendance bonus. A captured Cap1 wins. Otherwise, for company 005 with
    ''' branch 005 only, it copies 40B's Cap1 (the captured value, not 40B's Total). In every other
    ''' case the existing Total is kept and still added into PGR1.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("41B").Capturado Then
                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("41B").Cap1
                    Else
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41B").Total
                    mCONCEPTOS.Item("41B").Exento = 0
                    mCONCEPTOS.Item("41B").Gravado = mCONCEPTOS.Item("41B").Total - mCONCEPTOS.Item("41B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 41C attendance premium and mirrors it into 40B as a fully taxable amount, so
    ''' 40B is overwritten whenever either branch sets 41C.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiferenciaDAUSDIASO As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("41C").Capturado Then
                        ' A captured Cap1 acts as a number of daily wages. Example: Cap1 2 with
                        ' SueldoDiario 300 gives 600.
                        mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * .SueldoDiario
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                    Else
                        ' Automatic premium: one day's wage, only for company 002, factor category
                        ' "S", worker types SNA or SPA, and departments 304 or 1022.
                        If .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            mCONCEPTOS.Item("41C").Total = .SueldoDiario
                            ' Any gap between DAUS and DIASO, or any nonzero DIASR, cancels the
                            ' premium. Example: DAUS 7, DIASO 7, DIASR 0 keeps the wage, while
                            ' DAUS 7 with DIASO 6 gives 0.
                            DiferenciaDAUSDIASO = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                            If DiferenciaDAUSDIASO <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then
                                mCONCEPTOS.Item("41C").Total = 0
                            End If
                            mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                            mCONCEPTOS.Item("40B").Exento = 0
                            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                        End If
                    End If
                    ' Runs for both branches and for workers outside the automatic criteria. In
                    ' that last case 41C keeps its prior Total, which is still added into PGR1.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41C").Total
                    mCONCEPTOS.Item("41C").Exento = 0
                    mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus 41D: a captured Cap1 replaces Total, the amount is added into PGR1, and
    ''' it is fully taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sales productivity 41E follows the same captured-Cap1, PGR1 and fully taxable pattern as
    ''' 41D.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund contribution (concept 42) as daily wage times eligible days times
    ''' a percentage, capped by a limit derived from the zone minimum wage. It mirrors the result
    ''' into EX42 and EXEN as exempt income. In mode "F" (MOD_CALCULO) the contribution is cleared
    ''' unless concept 42 is marked IsFiniquito.
    ''' </summary>
    Function p_42_FondoAhorro( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                   ByVal MOD_CALCULO As String)
        Dim AcumuladoFltoPorDiasIncapacidad As Double = 0
        Dim ProporcionFltoPormesIncompleto As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim SM As Double = gPARAMS02.SalarioMinimoZona
                        Dim VacacionesDestajo As Double = .Item("DVAC").Total
                        ' In mode "F" vacation days (DVAC) are excluded from both the limit and
                        ' the eligible days.
                        If MOD_CALCULO = "F" Then VacacionesDestajo = 0
                        Dim LimiteFoncacot As Double
                        Dim AcumuladoNeto As Double
                        Dim i As Integer
                        Dim FonacotPorPeriodo As Double
                        ' Monthly ceiling is minimum wage × 30 × 10 × 0.13, then prorated by paid
                        ' days. Example: SM 100 gives 3900; with 15 total days in DNOM, SEPD,
                        ' DPEND and DIASO, the limit is 3900 / 30 × 15 = 1950.
                        LimiteFoncacot = (SM * 30 * 10 * 0.13)
                        LimiteFoncacot = (LimiteFoncacot / 30) * (.Item("DNOM").Total + VacacionesDestajo + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                        i = mPERIODO.Dias
                        ' A captured Cap1 becomes the contribution, and a zero Cap1 gives zero.
                        ' This branch never applies the limit.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                FonacotPorPeriodo = mCONCEPTOS.Item("42").Total
                            Else
                                FonacotPorPeriodo = 0
                                mCONCEPTOS.Item("42").Total = FonacotPorPeriodo
                            End If
                            ' The reset also clears the Cap fields and the Capturado flag, so a
                            ' later recalculation of concept 42 no longer sees a manual value.
                            If (MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False) Then
                                FonacotPorPeriodo = 0
                                mCONCEPTOS.Item("42").Cap1 = FonacotPorPeriodo
                                mCONCEPTOS.Item("42").Cap2 = FonacotPorPeriodo
                                mCONCEPTOS.Item("42").Cap3 = FonacotPorPeriodo
                                mCONCEPTOS.Item("42").Total = FonacotPorPeriodo
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            .Item("42").Exento = FonacotPorPeriodo
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        Else
                            ' InStr returns 0 when not found. Wrapping the code in commas requires
                            ' a whole-code match in the comma-separated parameter list, so "30"
                            ' does not match "304". Exiting here leaves concept 42, EX42 and EXEN
                            ' untouched.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                            AcumuladoNeto = .Item("DVIG").Total + VacacionesDestajo + .Item("SEPD").Total + .Item("DPEND").Total
                            AcumuladoFltoPorDiasIncapacidad = VacacionesDestajo + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            ProporcionFltoPormesIncompleto = .Item("DAUS").Total - .Item("DIASO").Total
                            ' Eligible days = DVIG + (vacations + DIASC + DPEND + SEPD) − (DAUS −
                            ' DIASO). Example: DVIG 15, the others 0, DAUS 2, DIASO 0 gives 13.
                            AcumuladoNeto = .Item("DVIG").Total + AcumuladoFltoPorDiasIncapacidad - ProporcionFltoPormesIncompleto
                            ' Negative day counts are floored at zero, giving a zero contribution.
                            If AcumuladoNeto <= 0 Then AcumuladoNeto = 0
                            Dim PRC_FA As Double = 0
                            ' The percentage depends only on the first character of the worker
                            ' type: "S" uses FondoAhorroSp and anything else uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PRC_FA = gPARAMS02.FondoAhorroSp
                            Else
                                PRC_FA = gPARAMS02.FondoAhorroCp
                            End If
                            ' Example: SueldoDiario 200 × 13 days × 0.13 = 338, which stays under
                            ' a limit of 1950.
                            FonacotPorPeriodo = mTRABAJADOR.SueldoDiario * AcumuladoNeto * PRC_FA
                            ' Cap1 stores the computed day count, not an amount, so the eligible
                            ' days stay visible on the concept.
                            .Item("42").Cap1 = AcumuladoNeto
                            .Item("42").Total = FonacotPorPeriodo
                            If (MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False) Then
                                FonacotPorPeriodo = 0
                                mCONCEPTOS.Item("42").Cap1 = FonacotPorPeriodo
                                mCONCEPTOS.Item("42").Cap2 = FonacotPorPeriodo
                                mCONCEPTOS.Item("42").Cap3 = FonacotPorPeriodo
                                mCONCEPTOS.Item("42").Total = FonacotPorPeriodo
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            ' The cap is applied after the mode "F" reset, so a reset value of 0
                            ' stays 0.
                            If FonacotPorPeriodo > LimiteFoncacot Then FonacotPorPeriodo = LimiteFoncacot
                        End If
                        ' Whatever the branch, the final amount is written as Total, EX42 and
                        ' Exento, so the contribution is fully exempt and Gravado ends at zero.
                        .Item("42").Total = FonacotPorPeriodo
                        .Item("EX42").Total = FonacotPorPeriodo
                        .Item("EXEN").Total += .Item("EX42").Total
                        .Item("42").Exento = FonacotPorPeriodo
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        ' For payroll type 6 the concept and EX42 are zeroed. EXEN has already
                        ' been increased by this point and is not reduced here.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            ' Single quotes in the worker key are doubled so the key is a valid
                            ' literal in the DataTable.Select filter expression.
                            Dim datos() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim(), "'", "''") & "'")
                            Dim SeleccionadoParaCompetenciaEjecutiva As Boolean = False
                            If datos.Length > 0 Then
                                ' A DBNull flag counts as not selected. With Option Strict Off the
                                ' returned object is converted to Boolean at run time.
                                SeleccionadoParaCompetenciaEjecutiva = IIf(IsDBNull(datos(0)("COMP_EJECUTIVA")) = False, datos(0)("COMP_EJECUTIVA"), False)
                            End If
                            If SeleccionadoParaCompetenciaEjecutiva = True Then
                                ' For selected company 001 workers with a positive concept 13, the
                                ' savings contribution is subtracted from 13, and 13 becomes fully
                                ' taxable.
                                If .Item("13").Total > 0 Then
                                    .Item("13").Total -= .Item("42").Total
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
    End Function

    ''' <summary>
    ''' Savings-fund interest 42A: when captured, the first nonzero of Cap1, Cap2, Cap3 becomes
    ''' Total, or 0 if all are zero. When not captured, Total is kept as it was.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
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
                ' Exento and Gravado are both zero whatever the Total, so this concept adds
                ' nothing to the exempt or taxable amounts here.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gas vouchers (concept 43): a captured Cap1 replaces Total, the amount is added into PGR1,
    ''' and it is fully taxable. p_43_LiquidacionFondoAhorroTrabajador also writes concept 43's
    ''' Total, so whichever runs later decides the value.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Worker-side savings-fund refund (concept 44). A captured amount is the first nonzero Cap
    ''' value, or 0. Otherwise the amount comes from CLS_TRABAJADORc.GetFAEspecial with selector
    ''' "T", is fully exempt, and is accumulated into EX44.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                    ' The worker key and payroll-type key are trimmed before the lookup. Selector
                    ' "T" distinguishes this call from the "E" call in
                    ' p_44A_DevolucionFondoAhorroEmpresa.
                    Dim FA As Double = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveTipoNomina.Trim, "T")
                    .Total = FA
                    .Exento = FA
                    .Gravado = 0
                    ' Only the computed branch feeds EX44. Captured amounts leave EX44, Exento and
                    ' Gravado unchanged.
                    mCONCEPTOS.Item("EX44").Total += FA
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company-side refund (concept 44A), the same as concept 44 but with selector "E". It also
    ''' accumulates into EX44, so EX44 holds the sum of both computed refunds.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                    Dim FA As Double = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveTipoNomina.Trim, "E")
                    .Total = FA
                    .Exento = FA
                    .Gravado = 0
                    mCONCEPTOS.Item("EX44").Total += FA
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker savings-fund liquidation written to concept 43. A captured amount is the first
    ''' nonzero Cap value, or 0. Exento and Gravado are not set here.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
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
                    ' Annual accumulation of concept 54 minus half of concept 71's Total. Example:
                    ' 5000 − 1000 / 2 = 4500.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company savings-fund liquidation for concept 43A. It uses the same capture rules and formula
    ''' as the worker version, so both yield the same computed amount.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                    ' Example: with 54's annual accumulation at 5000 and 71's Total at 1000, Total
                    ' is 4500.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Combined savings-fund liquidation 44Z. It must run after the methods that set 44, 44A and
    ''' 28, because it sums those totals and then zeroes them.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_( _
          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, the first nonzero Cap value is used. If all three are zero, Total
                ' keeps its previous value rather than being set to 0.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    Else
                        If .Item("44Z").Cap2 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap2
                        Else
                            If .Item("44Z").Cap3 <> 0 Then
                                .Item("44Z").Total = .Item("44Z").Cap3
                            End If
                        End If
                    End If
                Else
                    ' Example: 44 of 1200 + 44A of 1200 + 28 of 300 gives 2700.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' Zeroing the component totals leaves the combined amount only in 44Z. This also
                ' happens when 44Z was captured. The Exento values of 44 and 44A and the EX44
                ' accumulation are not touched.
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

End Class
