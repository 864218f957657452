' Computes payroll concept amounts for one worker and period by writing into a shared
' CLS_COLLECTION_CONCEPTOS, keyed by concept code. Each method sets a concept's Total, then splits
' it into Exento and Gravado, and several also add into accumulator concepts PGR1, PGR2, PGR3 or
' EXEN. Most follow one pattern: when Capturado is set, Total comes from the first non-zero of
' Cap1, Cap2 and Cap3; otherwise a formula built from other concepts, the worker, the period or
' the saldos applies. Accumulators are incremented rather than assigned, so calling a method twice
' in one calculation counts its amount twice, and methods that read other concepts' Totals must
' run after those concepts are computed. Errors are caught per method and shown in a message box,
' not rethrown, so the collection may be left partly updated.
Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PR As CLS_PERIODO = mPERIODO
            ' Total is reset before the capture check, so an uncaptured concept adds zero to PGR1
            ' instead of whatever value it held before.
            CP("27").Total = 0
            If CP("27").Capturado = True Then
                CP("27").Total = CP("27").Cap1
            End If

            ' Adds this concept's Total into the running PGR1 accumulator.
            CP("PGR1").Total = CP("PGR1").Total + CP("27").Total
            CP("27").Exento = 0
            ' Exento is fixed at zero, so the whole Total is Gravado; for example, Cap1 = 500
            ' gives Total 500, Exento 0 and Gravado 500.
            CP("27").Gravado = CP("27").Total - CP("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    Public Function p_27B_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PR As CLS_PERIODO = mPERIODO
            ' Same steps as concept 27, feeding the same PGR1 accumulator.
            CP("27B").Total = 0
            If CP("27B").Capturado = True Then
                CP("27B").Total = CP("27B").Cap1
            End If
            CP("PGR1").Total = CP("PGR1").Total + CP("27B").Total
            CP("27B").Exento = 0
            CP("27B").Gravado = CP("27B").Total - CP("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Takes the first non-zero of Cap1, Cap2, Cap3 without checking Capturado; if all
            ' three are zero, Total is not reassigned and its existing value is still added to
            ' PGR1.
            If CP("28").Cap1 <> 0 Then
                CP("28").Total = CP("28").Cap1
            ElseIf CP("28").Cap2 <> 0 Then
                CP("28").Total = CP("28").Cap2
            ElseIf CP("28").Cap3 <> 0 Then
                CP("28").Total = CP("28").Cap3
            End If
            CP("PGR1").Total = CP("PGR1").Total + CP("28").Total
            CP("28").Exento = 0
            CP("28").Gravado = CP("28").Total - CP("28").Exento
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same capture precedence as concept 28: Cap1 wins over Cap2, Cap2 over Cap3, and
            ' Total is untouched when all are zero.
            If CP("29").Cap1 <> 0 Then
                CP("29").Total = CP("29").Cap1
            ElseIf CP("29").Cap2 <> 0 Then
                CP("29").Total = CP("29").Cap2
            ElseIf CP("29").Cap3 <> 0 Then
                CP("29").Total = CP("29").Cap3
            End If
            CP("PGR1").Total = CP("PGR1").Total + CP("29").Total
            CP("29").Exento = 0
            CP("29").Gravado = CP("29").Total - CP("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TOPE As Double
            ' When captured, Cap1 is a count multiplied by SueldoDiario while Cap2 is a direct
            ' amount; for example, Cap1 = 15 and SueldoDiario = 400 give Total 6000.
            If mCONCEPTOS("30").Capturado = True Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 still drives the amount as Cap1 times SueldoDiario, so a
                ' zero Cap1 gives a zero Total.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The exempt ceiling is 30 times GetSalarioMinimo_ less what EX30 has already
            ' accumulated in mANUALES, so the exemption is shared across payments; for example,
            ' 200 × 30 = 6000, minus 2000 already used, leaves 4000.
            TOPE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            TOPE = TOPE - mANUALES("EX30").AcumuladoAnual
            ' Floors the remaining ceiling at zero, so an exhausted annual allowance yields Exento
            ' 0 rather than a negative value.
            TOPE = IIf(TOPE < 0, 0, TOPE)
            ' Continuing the example, a Total of 6000 against a ceiling of 4000 gives EX30 = 4000,
            ' adds 2000 to PGR2, and sets Exento 4000 and Gravado 2000.
            If mCONCEPTOS("30").Total > TOPE Then
                mCONCEPTOS("EX30").Total = TOPE
                mCONCEPTOS("PGR2").Total = mCONCEPTOS("PGR2").Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = TOPE
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' Within the ceiling, the whole Total is exempt, so the PGR2 increment is zero and
                ' Gravado ends at zero.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total = mCONCEPTOS("PGR2").Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CP As CLS_COLLECTION_CONCEPTOS
        Dim PR As CLS_PERIODO
        Dim TR As CLS_TRABAJADORc
        Dim SM As Double

        Try
            TR = mTRABAJADOR
            PR = mPERIODO
            CP = mCONCEPTOS

            ' Captures are consulted only when Capturado is set; otherwise Total keeps its stored
            ' value and still goes through the exemption split below.
            If CP("31").Capturado = True Then
                If CP("31").Cap1 <> 0 Then
                    CP("31").Total = CP("31").Cap1
                ElseIf CP("31").Cap2 <> 0 Then
                    CP("31").Total = CP("31").Cap2
                ElseIf CP("31").Cap3 <> 0 Then
                    CP("31").Total = CP("31").Cap3
                Else
                    CP("31").Total = 0

                End If
            End If
            ' The ceiling is 15 times GetSalarioMinimo_, with no annual amount subtracted, so it
            ' applies afresh on each call; for example, 200 gives 3000, and a Total of 5000 yields
            ' EX31 3000, Exento 3000, Gravado 2000, and adds 2000 to PGR3.
            SM = GetSalarioMinimo_(TR, PR) * 15

            If CP("31").Total > SM Then
                CP("EX31").Total = SM
                CP("PGR3").Total = CP("PGR3").Total + (CP("31").Total - CP("EX31").Total)
                CP("31").Exento = SM
                CP("31").Gravado = CP("31").Total - CP("31").Exento
            Else
                CP("EX31").Total = CP("31").Total
                CP("PGR3").Total = CP("PGR3").Total + (CP("31").Total - CP("EX31").Total)
                CP("31").Exento = CP("31").Total
                CP("31").Gravado = CP("31").Total - CP("31").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A non-zero Cap3 is a direct amount that overrides Cap1 times Cap2; for example, Cap3
            ' = 0, Cap1 = 10 and Cap2 = 250 give Total 2500.
            If CP("31A").Capturado = True Then
                If CP("31A").Cap3 <> 0 Then
                    CP("31A").Total = CP("31A").Cap3
                Else
                    CP("31A").Total = CP("31A").Cap1 * CP("31A").Cap2
                End If
            End If
            ' Added in full to PGR2 and treated as fully taxable.
            CP("PGR2").Total = CP("PGR2").Total + CP("31A").Total
            CP("31A").Exento = 0
            CP("31A").Gravado = CP("31A").Total - CP("31A").Exento
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only Cap1 and Cap2 are considered here, and Cap3 is ignored; when not captured,
            ' Total keeps its existing value.
            If mCONCEPTOS("32B").Capturado = True Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If
            ' The full Total joins PGR2 with the taxable parts of concepts 30 and 31A.
            CP("PGR2").Total = CP("PGR2").Total + CP("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS("40")
                If .Capturado = True Then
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
                    ' An uncaptured bonus is a rate applied to the combined Totals of concepts 01
                    ' and 02, so those must be computed before this method runs.
                    Dim PRDESOaAD As Double = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    ' CategoriaFactor "C" (after trimming) selects PremioPuntualidadCp, and any
                    ' other value selects PremioPuntualidadSp; for example, 01 + 02 = 4000 at a
                    ' rate of 0.1 gives 400.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = PRDESOaAD * gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = PRDESOaAD * gPARAMS02.PremioPuntualidadSp
                    End If
                End If
                ' Fully taxable, but unlike concepts 27 through 32B it is not added to any
                ' accumulator.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS("41")
                If .Capturado = True Then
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
                    ' Same base as concept 40, the Totals of 01 and 02, but with the
                    ' PremioAsistencia rates.
                    Dim PRDESOaAD As Double = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = PRDESOaAD * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = PRDESOaAD * gPARAMS02.PremioAsistenciaSp
                    End If
                End If
                ' Fully taxable and not added to any accumulator.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal MOD_CALCULO As String)
        Dim DV As Double = 0
        Dim DI As Double = 0
        Try
            Dim PR As CLS_PERIODO = mPERIODO
            Dim TRB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SM As Double = GetSalarioMinimo_(TRB, PR)
            ' The ceiling is GetSalarioMinimo_ × 30.4166 × 10 × 0.13, halved; for example, 200
            ' gives 200 × 30.4166 × 10 × 0.13 / 2 ≈ 3954.16.
            Dim TOPE As Double = (SM * 30.4166 * 10 * 0.13) / 2
            Dim DIAS As Integer
            Dim PCT, BASE As Double
            DIAS = PR.Dias
            ' When captured, Cap1 is the amount, and a zero Cap1 means zero because Cap2 and Cap3
            ' are not consulted.
            If mCONCEPTOS("42").Capturado = True Then
                If mCONCEPTOS("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    BASE = mCONCEPTOS("42").Total
                Else
                    BASE = 0
                    mCONCEPTOS("42").Total = BASE
                End If
                ' In mode "F", a concept not marked IsFiniquito is wiped: its captures and Total
                ' become zero and Capturado is cleared, so it contributes nothing.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    BASE = 0
                    mCONCEPTOS("42").Cap1 = BASE
                    mCONCEPTOS("42").Cap2 = BASE
                    mCONCEPTOS("42").Cap3 = BASE
                    mCONCEPTOS("42").Total = BASE
                    mCONCEPTOS("42").Capturado = False
                End If
                ' This Exento/Gravado split is provisional; both are overwritten after the ceiling
                ' is applied below.
                CP("42").Exento = BASE
                CP("42").Gravado = CP("42").Total - CP("42").Exento
            Else
                Dim DVFAHO As Double = CP("DVIG").Total + CP("DVAC").Total + CP("SEPD").Total
                ' The day count is DNOM plus DI (DVAC, DIASC, DPEND, DDESC and SEPD) minus DAUS,
                ' floored at zero; for example, DNOM 15, DI 2 and DAUS 1 give 16.
                DI = CP("DVAC").Total + CP("DIASC").Total + CP("DPEND").Total + CP("DDESC").Total + CP("SEPD").Total
                DV = CP("DAUS").Total
                DVFAHO = CP("DNOM").Total + DI - DV
                If DVFAHO <= 0 Then
                    DVFAHO = 0
                End If
                ' A first character of "S" in the trimmed TipoTrabajador selects FondoAhorroSp,
                ' and anything else selects FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    PCT = gPARAMS02.FondoAhorroSp
                Else
                    PCT = gPARAMS02.FondoAhorroCp
                End If
                ' BASE = (SueldoDiario × days + concept 14 Total) × PCT; for example, (400 × 16 +
                ' 600) × 0.13 = 910, so concept 14 must be computed first.
                BASE = (TRB.SueldoDiario * DVFAHO + CP("14").Total) * PCT
                ' In this branch Cap1 records the day count, whereas in the captured branch Cap1
                ' holds the amount itself.
                CP("42").Cap1 = DVFAHO
                CP("42").Total = BASE
                ' Mode "F" clears a non-IsFiniquito concept here too, including the day count just
                ' stored in Cap1.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    BASE = 0
                    mCONCEPTOS("42").Cap1 = BASE
                    mCONCEPTOS("42").Cap2 = BASE
                    mCONCEPTOS("42").Cap3 = BASE
                    mCONCEPTOS("42").Total = BASE
                    mCONCEPTOS("42").Capturado = False
                End If
            End If

            ' Both branches converge here: BASE is capped at TOPE and the whole capped amount is
            ' written as exempt, so Gravado always ends at zero.
            If BASE > TOPE Then
                BASE = TOPE
            End If
            ' Total is overwritten with the capped BASE, so an excess above TOPE is dropped rather
            ' than made taxable; for example, 5000 against 3954.16 leaves Total and Exento at
            ' 3954.16.
            CP("42").Total = BASE
            CP("EX42").Total = BASE
            ' EXEN is incremented, not set, so it gathers EX42 on top of whatever it already
            ' holds.
            CP("EXEN").Total = CP("EXEN").Total + CP("EX42").Total
            CP("42").Exento = BASE
            CP("42").Gravado = CP("42").Total - CP("42").Exento
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
                ' When not captured, Total is left as stored; Exento and Gravado are both forced
                ' to zero regardless of Total.
                If .Capturado = True Then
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
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same capture precedence as concept 28, applied without checking Capturado; the
            ' result is added to PGR1.
            If CP("43").Cap1 <> 0 Then
                CP("43").Total = CP("43").Cap1
            ElseIf CP("43").Cap2 <> 0 Then
                CP("43").Total = CP("43").Cap2
            ElseIf CP("43").Cap3 <> 0 Then
                CP("43").Total = CP("43").Cap3
            End If
            CP("PGR1").Total = CP("PGR1").Total + CP("43").Total
            CP("43").Exento = 0
            CP("43").Gravado = CP("43").Total - CP("43").Exento
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim MA As CLS_COLLECTION_CONCEPTOS
        Dim CC As CLS_CONCEPTO
        Try
            MA = mANUALES
            CC = mCONCEPTOS("44")
            If CC.Capturado = True Then
                If CC.Cap1 <> 0 Then
                    CC.Total = CC.Cap1
                ElseIf CC.Cap2 <> 0 Then
                    CC.Total = CC.Cap2
                ElseIf CC.Cap3 <> 0 Then
                    CC.Total = CC.Cap3
                Else
                    CC.Total = 0
                End If
            Else
                ' When not captured, Total is the Saldo stored under key "54" if mSALDOS has one;
                ' otherwise Total keeps its existing value.
                If mSALDOS("54") IsNot Nothing Then
                    CC.Total = mSALDOS("54").Saldo
                End If
            End If
            ' Both parts are zero whatever Total is, and no accumulator is touched.
            CC.Exento = 0
            CC.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim MA As CLS_COLLECTION_CONCEPTOS
        Dim CC As CLS_CONCEPTO
        Try
            MA = mANUALES
            CC = mCONCEPTOS("44A")
            If CC.Capturado = True Then
                If CC.Cap1 <> 0 Then
                    CC.Total = CC.Cap1
                ElseIf CC.Cap2 <> 0 Then
                    CC.Total = CC.Cap2
                ElseIf CC.Cap3 <> 0 Then
                    CC.Total = CC.Cap3
                Else
                    CC.Total = 0
                End If
            Else
                ' Same rule as concept 44, reading the saldo under key "54A" instead.
                If mSALDOS("54A") IsNot Nothing Then
                    CC.Total = mSALDOS("54A").Saldo
                End If
            End If
            CC.Exento = 0
            CC.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Writes concept "43", the same key p_43_ValesGasolina_ uses, so whichever of the two
            ' runs later determines its Total.
            With mCONCEPTOS("43")
                If .Capturado = True Then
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
                    ' When not captured, Total is the annual accumulation of concept 54 less half
                    ' of concept 71's Total; for example, 12000 − 2000 / 2 = 11000. Exento and
                    ' Gravado are not set here.
                    .Total = (mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2))
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")
                If .Capturado = True Then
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
                    ' Same formula with concept 54A, so 54A and 71 must already be filled.
                    .Total = (mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2))
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured concept whose three captures are all zero keeps its existing Total.
            If CC("44Z").Capturado = True Then
                If CC("44Z").Cap1 <> 0 Then
                    CC("44Z").Total = CC("44Z").Cap1
                ElseIf CC("44Z").Cap2 <> 0 Then
                    CC("44Z").Total = CC("44Z").Cap2
                ElseIf CC("44Z").Cap3 <> 0 Then
                    CC("44Z").Total = CC("44Z").Cap3
                End If
            Else
                ' When not captured, Total combines 44, 44A and 28; for example, 5000 + 5000 + 300
                ' = 10300, so those three methods must run first.
                CC("44Z").Total = CC("44").Total + CC("44A").Total + CC("28").Total
            End If
            ' The three components are zeroed after being combined, so their amounts appear only
            ' under 44Z; running this again uncaptured would therefore give a Total of zero.
            CC("44").Total = 0
            CC("44A").Total = 0
            CC("28").Total = 0
            CC("44Z").Exento = 0
            CC("44Z").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
End Class
