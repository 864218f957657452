' Computes payroll concepts 30, 31, 40, 41, 42, 44, 44A and 44Z by writing Total, Exento and
' Gravado into the concept collection that the caller passes in. Exempt caps are a daily base from
' gPARAMS02 (UMA or minimum wage) times a fixed multiple, and taxable remainders are added with +=
' into the PGR2 or PSGR totals. The methods read totals that must already exist: day counts such
' as DVIG, DNOM, DAUS, SEPD and DPEND, and concepts 01 and 02. Concept 42 must run before 44 and
' 44A, 44 before 44A (44 assigns EX44 and 44A adds to it), and 44Z after all three because it
' zeroes them. No method returns a value; on an exception a message box is shown and any fields
' already written keep their values.
Option Strict Off
Option Explicit On
Imports MINETRA.SISTEMA_ESPIRIT.MOD_ACCESO_DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO

    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'Aplicarle por default, la cap.1 es la formula
            If mCONCEPTOS("30").Capturado Then
                ' When captured, Cap1 is a number of days multiplied by the daily salary, and Cap2
                ' is a direct amount used only when Cap1 is zero; with both zero the concept is
                ' zero.
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' When not captured, the same Cap1 times daily salary formula applies, so a zero
                ' Cap1 gives a zero Total.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'Acumular el gravado y aguinaldo hasta 30 UMAS o 30 SM del sistema proporcional
            Dim mTopeExcento As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The yearly cap is reduced by the exempt amount already accumulated this year in
            ' EX30. The equality test compares both values as text, and a match sets the remaining
            ' cap to zero.
            If CStr(mTopeExcento) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                mTopeExcento = 0
            Else
                mTopeExcento = mTopeExcento - mANUALES("EX30").AcumuladoAnual
            End If
            ' A cap that went negative, because prior exemptions exceeded it, is clamped to zero,
            ' so the whole amount becomes taxable.
            mTopeExcento = IIf(mTopeExcento <= 0, 0, mTopeExcento)
            ' Worked example: a daily base of 100 gives a cap of 3000. If 1000 was already
            ' exempted, 2000 remains. An amount of 2500 then gives EX30 = 2000 and adds 500 to
            ' PGR2.
            If mCONCEPTOS("30").Total > mTopeExcento Then
                mCONCEPTOS("EX30").Total = mTopeExcento
                ' PGR2 is accumulated rather than assigned, so running this method twice in one
                ' calculation adds the taxable part twice.
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mTopeExcento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                ' Under the cap, EX30 equals the whole amount and the increment to PGR2 is zero.
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

            End With
            With mPERIODO

            End With
            With mCONCEPTOS
                ' The first non-zero capture among Cap1, Cap2 and Cap3 wins. When not captured,
                ' Total is left as it was before the call.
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
                Else
                    'Debe capturarse
                End If

                Dim mgravado As Double
                ' The exempt cap is 15 times the daily base and, unlike concept 30, is not reduced
                ' by amounts exempted earlier in the year.
                Dim mTopeExcento As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Worked example: a daily base of 100 gives a cap of 1500. A payment of 2000 gives
                ' EX31 = 1500, adds 500 to PGR2, and splits the concept into Exento 1500 and
                ' Gravado 500.
                If mCONCEPTOS("31").Total > mTopeExcento Then
                    mCONCEPTOS("EX31").Total = mTopeExcento
                    mCONCEPTOS("PGR2").Total += mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total
                    mCONCEPTOS("31").Exento = mTopeExcento
                    mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento
                Else
                    mCONCEPTOS("EX31").Total = mCONCEPTOS("31").Total
                    mCONCEPTOS("PGR2").Total += mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total
                    mCONCEPTOS("31").Exento = mCONCEPTOS("31").Total
                    mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR

            End With
            With mPERIODO

            End With
            ' AplicaUma must be the exact text "SI" to use the UMA; any other value falls back to
            ' the minimum wage.
            Dim TOPE_EX40 As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim TOPE_P40 As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Calendar days in the month of the period's start date, used to prorate a fixed
            ' monthly premium.
            Dim mDiasNominales As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            Dim mTOPE_semanal As Double = mCONCEPTOS("DNOM").Total
            ' The period cap is the daily base times the DNOM day count. For example, 100 times 15
            ' days gives a cap of 1500. The cap is applied only to calculated amounts, not to
            ' captured ones.
            Dim TOPE_EX40_PERIODO As Double = TOPE_EX40 * mTOPE_semanal
            With mCONCEPTOS("40")
                If .Capturado Then
                    ' A captured premium takes Cap1 as is, with no cap.
                    .Total = .Cap1
                Else
                    ' The exclusion list must wrap every worker key in commas, including the first
                    ' and last. With list ",12,45,", key 45 matches but key 4 does not. A match
                    ' leaves the function before Total, Exento and Gravado are touched.
                    If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim + ",") Then Exit Function 'p_40_PremioPuntualidad

                    Dim mDiasPagoPunt As Double
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' With PagoVigencia equal to "NO", absence days (DAUS) are deducted from
                        ' the days the premium pays. Any other value pays them.
                        mDiasPagoPunt = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                    Else
                        mDiasPagoPunt = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    End If
                    Dim TOPE_PP As Double
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        TOPE_PP = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        TOPE_PP = 7
                    End If

                    Dim mDASC As Double

                    ' The base for percentage premiums is the sum of the totals of concepts 01 and
                    ' 02, so those must be calculated first.
                    mDASC = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                    ' Workers whose CategoriaFactor is "C" use the Cp/Cc parameters; every other
                    ' value uses Sp/Sc.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        'El trabajador es de confianza
                        If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                            .Total = mDASC * gPARAMS02.PremioPuntualidadCp
                        ElseIf gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                            ' The monthly amount is prorated by days. For example, 600 for a
                            ' 30-day month with 15 pay days gives 300.
                            .Total = gPARAMS02.PremioPuntualidadCc / mDiasNominales * mDiasPagoPunt
                        End If
                    Else
                        'El trabajador es de Sindicalizado
                        If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                            ' Percentage mode: for example, a base of 5000 with a parameter of
                            ' 0.10 gives 500.
                            .Total = mDASC * gPARAMS02.PremioPuntualidadSp
                        ElseIf gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadSc / mDiasNominales * mDiasPagoPunt
                        End If
                    End If

                    ' The result is capped at the period cap computed above.
                    If .Total >= TOPE_EX40_PERIODO Then
                        .Total = TOPE_EX40_PERIODO
                    End If
                End If
                ' The premium is always treated as fully taxable, whether captured or calculated.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

            End With
            With mPERIODO

            End With
            ' Same structure as concept 40, but using the attendance parameters and the
            ' Trab_p_asis exclusion list.
            Dim TOPE_EX41 As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim TOPE_P41 As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasNominales As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            Dim mTOPE_semanal As Double = mCONCEPTOS("DNOM").Total
            Dim TOPE_EX41_PERIODO As Double = TOPE_EX41 * mTOPE_semanal
            With mCONCEPTOS("41")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' A worker key found in the comma-wrapped exclusion list leaves the function
                    ' with the concept untouched.
                    If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim + ",") Then Exit Function 'p_41_PremioAsistencia

                    Dim mDiasPagoPunt As Double
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mDiasPagoPunt = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                    Else
                        mDiasPagoPunt = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    End If
                    Dim TOPE_PP As Double
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        TOPE_PP = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        TOPE_PP = 7
                    End If

                    Dim mDASC As Double

                    mDASC = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                    ' The category test, the parameter-pair rule and the proration mirror concept
                    ' 40. For example, a monthly amount of 900 over a 31-day month with 31 pay
                    ' days gives 900.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        'El trabajador es de confianza
                        If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                            .Total = mDASC * gPARAMS02.PremioAsistenciaCp
                        ElseIf gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc / mDiasNominales * mDiasPagoPunt
                        End If
                    Else
                        'El trabajador es de Sindicalizado
                        If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                            .Total = mDASC * gPARAMS02.PremioAsistenciaSp
                        ElseIf gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / mDiasNominales * mDiasPagoPunt
                        End If
                    End If

                    ' The calculated premium is capped at the daily base times the DNOM days.
                    If .Total >= TOPE_EX41_PERIODO Then
                        .Total = TOPE_EX41_PERIODO
                    End If
                End If
                ' Exento is forced to zero, so Gravado equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                        End With
                        Dim TOPE_SUELDO_FA As Double = 0

                        ' TOPE, chosen by AplicaUma, feeds the per-period salary cap. mEX42,
                        ' chosen by Exento_UMA, feeds the monthly exempt cap.
                        Dim TOPE As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mEX42 As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Vacation days come from DVAC, DVAA and SEPVA. They are zeroed when
                        ' MOD_CALCULO is "F".
                        Dim mDVAC = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DVAA").Total + mCONCEPTOS("SEPVA").Total

                        Dim mDiasMes As Integer
                        mDiasMes = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                        If MOD_CALCULO = "F" Then mDVAC = 0
                        ' Worked example: TOPE of 100 gives 100 * 30.4 * 10 * 0.13 = 3952. Divided
                        ' by 30 that is about 131.73 per day, and 15 counted days give about 1976.
                        TOPE_SUELDO_FA = TOPE * 30.4 * 10 * 0.13
                        TOPE_SUELDO_FA = (TOPE_SUELDO_FA / 30) * (mCONCEPTOS("DNOM").Total + mDVAC + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total)

                        ' The monthly exempt cap is reduced by what EX42 has accumulated this
                        ' month and clamped at zero. For example, a base of 100 gives 3900; with
                        ' 1000 already exempt, 2900 remains.
                        Dim mTOPEEX42 = mEX42 * 30 * 10 * 0.13
                        mTOPEEX42 -= mANUALES("EX42").AcumuladoMensual
                        mTOPEEX42 = IIf(mTOPEEX42 <= 0, 0, mTOPEEX42)
                        Dim mCP As Double
                        Dim mDias As Integer = mPERIODO.Dias

                        ' A captured amount is split against the exempt cap but is not limited by
                        ' the salary cap.
                        If mCONCEPTOS("42").Capturado Then
                            mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1

                            Dim mFA As Double
                            mFA = mCONCEPTOS("42").Total
                            ' In mode "F", when IsFiniquito is zero, the concept is cleared and
                            ' marked as not captured, so it contributes nothing.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                                mFA = 0
                                mCONCEPTOS("42").Cap1 = mFA
                                mCONCEPTOS("42").Cap2 = mFA
                                mCONCEPTOS("42").Cap3 = mFA
                                mCONCEPTOS("42").Total = mFA
                                mCONCEPTOS("42").Capturado = False
                            End If
                            mCP = mFA
                            If mFA > mTOPEEX42 Then
                                .Item("42").Exento = mTOPEEX42
                            Else
                                .Item("42").Exento = mFA
                            End If
                        Else

                            ' The department and position lists use the same comma-wrapped
                            ' matching. A match exits before anything is written to 42, EX42 or
                            ' PSGR.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim + ",") Then Exit Function 'SE ENCUETRA EN LA LISTA DE EXCLUIDOS
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim + ",") Then Exit Function 'SE ENCUETRA EN LA LISTA DE EXCLUIDOS

                            Dim mX As Double

                            mX = mCONCEPTOS("DVIG").Total + mDVAC + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            Dim mBASE_FA1 As Double = 0
                            Dim mDAUS As Double = 0
                            mBASE_FA1 = mDVAC + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            ' Absences are reduced by DIASO days, and the day count is floored at
                            ' zero. For example, DVIG 15 with DAUS 2 and DIASO 1 and no other days
                            ' gives 14.
                            mDAUS = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total
                            mX = mCONCEPTOS("DVIG").Total + mBASE_FA1 - mDAUS
                            If mX <= 0 Then mX = 0

                            Dim mDASC As Double
                            mDASC = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                            ' Here the parameter set is chosen by the first letter of
                            ' TipoTrabajador ("S" versus anything else), not by CategoriaFactor as
                            ' in concepts 40 and 41. The same rule applies that exactly one of
                            ' each parameter pair must be non-zero; otherwise mCP stays zero.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                                    mCP = mDASC * gPARAMS02.FondoAhorroSp
                                ElseIf gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                                    ' The monthly amount is prorated by the computed days. For
                                    ' example, 1000 for a 30-day month with 14 days gives about
                                    ' 466.67.
                                    mCP = gPARAMS02.FondoAhorroSc / mDiasMes * mX
                                End If
                            Else
                                If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                                    mCP = mDASC * gPARAMS02.FondoAhorroCp
                                ElseIf gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                                    mCP = gPARAMS02.FondoAhorroCc / mDiasMes * mX
                                End If
                            End If
                            ' Cap1 is overwritten with the computed day count, and Total holds the
                            ' uncapped amount until the final assignment below.
                            .Item("42").Cap1 = mX
                            .Item("42").Total = mCP
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                                mCP = 0
                                mCONCEPTOS("42").Cap1 = mCP
                                mCONCEPTOS("42").Cap2 = mCP
                                mCONCEPTOS("42").Cap3 = mCP
                                mCONCEPTOS("42").Total = mCP
                                mCONCEPTOS("42").Capturado = False
                            End If
                            ' The salary cap is applied before the exempt split, so Exento never
                            ' exceeds the capped amount.
                            If mCP > TOPE_SUELDO_FA Then
                                mCP = TOPE_SUELDO_FA
                            End If
                            If mCP > mTOPEEX42 Then
                                .Item("42").Exento = mTOPEEX42
                            Else
                                .Item("42").Exento = mCP
                            End If
                        End If

                        ' Total is reassigned to the capped amount. EX42 mirrors Exento, and only
                        ' the taxable excess is added to PSGR.
                        .Item("42").Total = mCP
                        .Item("EX42").Total = .Item("42").Exento
                        .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' The captured amount is fully exempt. EX44 is assigned, not added to, so concept 44
            ' must run before 44A.
            With mCONCEPTOS("44")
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
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    'hay que tomar en cuenta todo lo que ha descontado

                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If

                    ' This period's concept 42 total is added, so concept 42 must already have
                    ' been calculated.
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Mirrors concept 44 but reads the balance of 54A. It adds to EX44 so both refunds
            ' share one exempt total.
            With mCONCEPTOS("44A")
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
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    'hay que tomar en cuenta todo lo que ha descontado

                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If

                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    ' Like concept 44, this adds the current concept 42 total on top of the
                    ' balance.
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' With a capture whose three fields are all zero, there is no Else branch, so
                ' Total keeps its prior value.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Worked example: 44 = 3000, 44A = 3000 and 28 = 500 give 44Z = 6500.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The component totals are zeroed after being folded in, so they are not paid
                ' twice. Running 44Z before them would lose their amounts. Exento and Gravado of
                ' 44Z are set to zero.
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

End Class
