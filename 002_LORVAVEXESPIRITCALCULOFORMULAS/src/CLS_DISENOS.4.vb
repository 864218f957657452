' Calculates payroll concept amounts for one employee and period, one method per concept code.
' Every method reads and writes items of the CLS_COLLECTION_CONCEPTOS keyed by string codes and
' returns no value of its own. A manually captured amount (Capturado with Cap1..Cap3) overrides
' the formula. Each Total is then split into Exento and Gravado, and the exempt part is often
' mirrored into a companion item such as EX31, EX40, EX41, EX42 or 49. Rates, caps and exclusion
' lists come from the shared gPARAMS02. Call order matters: 44Z consumes and zeroes 44, 44A and
' 28, and 53 copies 45. Errors are shown in a MessageBox and swallowed.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO

    ''' <summary>PTU por pagar</summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' All results are written into mCONCEPTOS; the function never assigns a return value, so
        ' callers get Nothing.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("31").Capturado = True Then
                            ' A captured amount takes the first non-zero of Cap1, Cap2, Cap3 in
                            ' that order, and all three zero gives 0. If "31" is not captured, its
                            ' existing Total is kept and only split below.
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
                        Dim xPTU As Double
                        ' The exempt ceiling is 15 times the value from GetSalarioMinimo_. With a
                        ' value of 100 the ceiling is 1500.
                        xPTU = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        ' Example with a ceiling of 1500 and Total 2000: EX31 = 1500, PGR2 grows
                        ' by 500, Exento 1500, Gravado 500. Below the ceiling, everything is
                        ' exempt and PGR2 grows by 0.
                        If .Item("31").Total > xPTU Then
                            .Item("EX31").Total = xPTU
                            ' PGR2 is added to, not overwritten, so it accumulates the taxable
                            ' excess across whatever else adds to it.
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = xPTU
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>PREMIO PUNTUALIDAD</summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim xTOTAL As Double
                        Dim xCalculo As Double
                        Dim zDIASP As Double

                        Dim xFAC As Double
                        Dim FG(2) As Double
                        Dim Pmax As Double


                        FG(0) = gPARAMS02.SalarioMinimoDf
                        FG(1) = gPARAMS02.SalarioMinimoZona
                        ' zDIASP sums the DINCAP, DIAST and DIASM day counts. These days are added
                        ' both to the cap base and to the paid-days base below.
                        zDIASP = .Item("DINCAP").Total + .Item("DIAST").Total + .Item("DIASM").Total
                        Dim zDIASF As Double
                        zDIASF = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        Dim Dnm As Double
                        Dnm = .Item("DNOM").Total + zDIASP
                        ' The premium is capped at SalarioMinimoDf times (DNOM + zDIASP). For
                        ' example, 100 × (14 + 1) = 1500.
                        Pmax = FG(0) * Dnm
                        With .Item("40")
                            ' A captured premium takes Cap1 as is and skips the exclusion list,
                            ' the formula and the Pmax cap.
                            If .Capturado Then
                                .Total = .Cap1
                            Else
                                ' InStr returns the match position, and any non-zero position
                                ' counts as True. The employee key must appear wrapped in commas,
                                ' so Trab_p_punt needs leading and trailing commas. Leaving here
                                ' keeps "40" and EX40 as they were.
                                If InStr(gPARAMS02.Trab_p_punt, "," + mTRABAJADOR.Clave.Trim() + ",") Then Exit Function
                                ' With PagoVigencia "NO", absence days (DAUS) reduce the paid
                                ' days. Any other value pays them.
                                If gPARAMS02.PagoVigencia = "NO" Then
                                    xTOTAL = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + zDIASP - mCONCEPTOS.Item("DAUS").Total
                                Else
                                    xTOTAL = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + zDIASP
                                End If
                                'Paga Vigencia
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                                    ' The fixed amount is treated as per period: 15 days when
                                    ' Categoria starts with "Q", 7 when it starts with "S",
                                    ' otherwise the period's own Dias.
                                    xFAC = 15
                                ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                    xFAC = 7
                                Else
                                    xFAC = mPERIODO.Dias
                                End If
                                ' The percentage base is the daily salary times the paid days,
                                ' plus the totals of concepts 21, 02G, 02Q and 02R. Those concepts
                                ' must be calculated before this one.
                                xCalculo = (mTRABAJADOR.SueldoDiario * xTOTAL) + mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02Q").Total + mCONCEPTOS.Item("02R").Total
                                ' CategoriaFactor "C" uses the Cp/Cc parameters and any other
                                ' value uses Sp/Sc. The percentage wins over the fixed amount when
                                ' both are positive. If neither is positive, Total keeps its prior
                                ' value.
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    If gPARAMS02.PremioPuntualidadCp > 0 Then
                                        .Total = xCalculo * gPARAMS02.PremioPuntualidadCp
                                    ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                        ' Example with Cc = 300 in a "Q" period and 14 paid days:
                                        ' 300 / 15 × 14 = 280.
                                        .Total = (gPARAMS02.PremioPuntualidadCc / xFAC) * xTOTAL
                                    End If

                                Else
                                    If gPARAMS02.PremioPuntualidadSp > 0 Then
                                        .Total = xCalculo * gPARAMS02.PremioPuntualidadSp
                                    ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                        .Total = (gPARAMS02.PremioPuntualidadSc / xFAC) * xTOTAL
                                    End If
                                End If
                                If .Total >= Pmax Then
                                    .Total = Pmax
                                End If
                            End If

                            ' Every path, captured or calculated, treats the whole premium as
                            ' exempt and copies it to EX40.
                            .Exento = .Total
                            .Gravado = 0
                            mCONCEPTOS.Item("EX40").Total = .Total
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>PREMIO ASISTENCIA</summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim xTOTAL As Double
                        Dim xCalculo As Double
                        Dim zDIASP As Double
                        Dim xFAC As Double
                        Dim FG(2) As Double
                        Dim Pmax As Double
                        FG(0) = gPARAMS02.SalarioMinimoDf
                        FG(1) = gPARAMS02.SalarioMinimoZona
                        ' Same day and cap setup as the punctuality premium: zDIASP feeds both
                        ' Pmax = SalarioMinimoDf × (DNOM + zDIASP) and the paid-days base.
                        zDIASP = .Item("DINCAP").Total + .Item("DIAST").Total + .Item("DIASM").Total
                        Dim zDIASF As Double
                        zDIASF = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        Dim Dnm As Double
                        Dnm = .Item("DNOM").Total + zDIASP
                        Pmax = FG(0) * Dnm
                        With .Item("41")
                            If .Capturado Then
                                .Total = .Cap1
                            Else
                                ' The exclusion list here is Trab_p_asis, matched the same
                                ' comma-wrapped way. A match leaves "41" and EX41 untouched.
                                If InStr(gPARAMS02.Trab_p_asis, "," + mTRABAJADOR.Clave.Trim() + ",") Then Exit Function
                                If gPARAMS02.PagoVigencia = "NO" Then
                                    xTOTAL = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + zDIASP - mCONCEPTOS.Item("DAUS").Total
                                Else
                                    xTOTAL = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + zDIASP
                                End If
                                'Paga Vigencia
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                                    xFAC = 15
                                ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                    xFAC = 7
                                Else
                                    xFAC = mPERIODO.Dias
                                End If
                                xCalculo = (mTRABAJADOR.SueldoDiario * xTOTAL) + mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02Q").Total + mCONCEPTOS.Item("02R").Total
                                ' For category "C" the percentage Cp is tried before the fixed Cc.
                                ' For other categories the fixed Sc is tried before the percentage
                                ' Sp, so Sc wins when both are positive.
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    If gPARAMS02.PremioAsistenciaCp > 0 Then
                                        .Total = xCalculo * gPARAMS02.PremioAsistenciaCp
                                    ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                        .Total = (gPARAMS02.PremioAsistenciaCc / xFAC) * xTOTAL
                                    End If

                                Else
                                    If gPARAMS02.PremioAsistenciaSc > 0 Then
                                        ' The fixed amount is prorated as (amount / xFAC) × paid
                                        ' days, with xFAC set to 15, 7 or Dias by the period
                                        ' category.
                                        .Total = (gPARAMS02.PremioAsistenciaSc / xFAC) * xTOTAL
                                    ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                        .Total = xCalculo * gPARAMS02.PremioAsistenciaSp
                                    End If
                                End If

                                If .Total >= Pmax Then
                                    .Total = Pmax
                                End If
                            End If
                            ' The whole amount is exempt and is mirrored to EX41, including
                            ' captured values, which bypass the Pmax cap.
                            .Exento = .Total
                            .Gravado = 0
                            mCONCEPTOS.Item("EX41").Total = .Total
                        End With
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function

    ''' <summary>Fondo de ahorro: Aportacion trabajador </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal MOD_CALCULO As String) As Object

        Dim xTOTAL As Double
        Dim Vals02(2) As Double
        Dim zDIASP As Double = 0

        Dim Msg As String
        Dim VACAC As Double
        Dim VACAS As Double = 0
        Dim tTOT As Double
        Dim DiasPeriodo As Integer
        Dim rTOTAL As Double
        Dim PorAhorro As Double
        Dim Tpmax As Double
        Dim Fondo As Double


        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Vals02(1) = gPARAMS02.SalarioMinimoZona
                        zDIASP = .Item("DINCAP").Total + .Item("DIAST").Total + .Item("DIASM").Total

                        VACAC = .Item("DVAC").Total


                        ' In mode "F", vacation days are excluded from both the legal ceiling and
                        ' the contribution day count.
                        If MOD_CALCULO = "F" Then
                            VACAC = 0
                        End If

                        ' The ceiling is SalarioMinimoZona × 30.4 × 10 × 0.13 / 30 per day, times
                        ' the listed days. With a zone minimum of 100 that is about 131.73 per
                        ' day, and 15 days gives about 1976. It is applied only to the calculated
                        ' branch, not to captured amounts.
                        Fondo = Vals02(1) * 30.4 * 10 * 0.13 / 30 * (.Item("DNOM").Total + VACAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total + zDIASP)

                        DiasPeriodo = mPERIODO.Dias
                        If mCONCEPTOS.Item("42").Capturado = True Then
                            .Item("42").Total = .Item("42").Cap1
                            tTOT = .Item("42").Total
                            ' In mode "F", a captured amount on a concept whose IsFiniquito is 0
                            ' is wiped: all Caps and Total become 0 and the capture flag is
                            ' cleared.
                            If MOD_CALCULO = "F" And .Item("42").IsFiniquito = 0 Then
                                tTOT = 0
                                .Item("42").Cap1 = tTOT
                                .Item("42").Cap2 = tTOT
                                .Item("42").Cap3 = tTOT
                                .Item("42").Total = tTOT
                                .Item("42").Capturado = False
                            End If
                            .Item("42").Exento = tTOT
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        Else
                            ' Employees whose department or position key appears comma-wrapped in
                            ' NoPagaFondoDepto or NoPagaFondoPuesto leave "42", EX42 and EXEN
                            ' untouched.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim() + ",") Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," + mTRABAJADOR.ClavePuesto.Trim() + ",") Then Exit Function

                            rTOTAL = .Item("DVIG").Total + VACAC + .Item("SEPD").Total + .Item("DPEND").Total + zDIASP
                            xTOTAL = VACAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total + zDIASP
                            VACAS = .Item("DAUS").Total - .Item("DIASO").Total
                            ' The effective day count is DVIG + VACAC + DIASC + DPEND + SEPD +
                            ' zDIASP − (DAUS − DIASO), floored at 0. For example, DVIG 15, DAUS 2
                            ' and DIASO 1 give 14.
                            rTOTAL = .Item("DVIG").Total + xTOTAL - VACAS
                            If rTOTAL <= 0 Then
                                rTOTAL = 0
                            End If
                            ' The rate is FondoAhorroSp when TipoTrabajador starts with "S",
                            ' otherwise FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PorAhorro = gPARAMS02.FondoAhorroSp
                            Else
                                PorAhorro = gPARAMS02.FondoAhorroCp
                            End If
                            tTOT = ((mTRABAJADOR.SueldoDiario * rTOTAL) + mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("02R").Total) * PorAhorro
                            ' Cap1 holds the day count used, not an amount, while Total holds the
                            ' contribution before capping.
                            .Item("42").Cap1 = rTOTAL
                            .Item("42").Total = tTOT
                            ' The same mode-"F" wipe as the captured branch. After it, tTOT is 0,
                            ' so the cap below has no effect.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                tTOT = 0
                                mCONCEPTOS.Item("42").Cap1 = tTOT
                                mCONCEPTOS.Item("42").Cap2 = tTOT
                                mCONCEPTOS.Item("42").Cap3 = tTOT
                                mCONCEPTOS.Item("42").Total = tTOT
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            If tTOT > Fondo Then
                                tTOT = Fondo
                            End If
                        End If
                        ' Both branches end here. The full amount is exempt, EX42 mirrors it, and
                        ' EXEN is added to rather than overwritten.
                        .Item("42").Total = tTOT
                        .Item("EX42").Total = tTOT
                        .Item("EXEN").Total += .Item("EX42").Total
                        .Item("42").Exento = tTOT
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>Devolucion Fondo de ahorro: Aportacion trabajador </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mANUALES
                With mCONCEPTOS
                    'DEVOLUCION FONDO DE AHORRO TRABAJADOR
                    With .Item("44")
                        ' A captured refund takes the first non-zero of Cap1, Cap2, Cap3, or 0 if
                        ' all are zero.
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
                            ' Otherwise the refund is the Saldo of balance "54" when that balance
                            ' exists. If it is missing, Total keeps whatever it held.
                            If mSALDOS.Item("54") IsNot Nothing Then
                                .Total = mSALDOS.Item("54").Saldo
                            End If
                        End If
                        ' The refund is recorded with both Exento and Gravado at 0, whatever the
                        ' Total.
                        .Exento = 0
                        .Gravado = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>Devolucion Fondo de ahorro: Aportacion empresa</summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mANUALES
                With mCONCEPTOS
                    With .Item("44A")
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
                            ' Same rule as the worker refund, but it reads balance "54A" and
                            ' writes concept "44A".
                            If mSALDOS.Item("54A") IsNot Nothing Then
                                .Total = mSALDOS.Item("54A").Saldo
                            End If
                        End If
                        .Exento = 0
                        .Gravado = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function


    ''' <summary>Liquidación de Fondo de Ahorro  TRABAJADOR </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS
                ' When captured, the first non-zero Cap wins. If all three are zero there is no
                ' else branch, so the existing 44Z Total is kept.
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Otherwise the liquidation totals concepts 44, 44A and 28. That needs p_44
                    ' and p_44A, and whatever sets 28, to have run first.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The three source concepts are zeroed on every path so their amounts appear only
                ' once, under 44Z. Calling this twice therefore leaves 44Z at 0 on the second
                ' uncaptured call.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>Vales de despensa </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            ' dip sums the DINCAP, DIAST and DIASM days of the current period.
                            Dim dip As Double = .Item("DINCAP").Total + .Item("DIAST").Total + .Item("DIASM").Total

                            Dim xDiasPagoSEMANAL As Double
                            xDiasPagoSEMANAL = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            ' Paid days for the current period are DVIG + DVAC + SEPD + DPEND −
                            ' (DAUS − DIASO) + dip. The subtraction is of the net difference, so
                            ' DIASO days offset DAUS.
                            xDiasPagoSEMANAL -= .Item("DAUS").Total - .Item("DIASO").Total
                            xDiasPagoSEMANAL += dip

                            ' For a hire date inside the period, the count is replaced by calendar
                            ' days from hire to period end, inclusive. A hire on the 10th with the
                            ' period ending on the 15th gives 6.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                xDiasPagoSEMANAL = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            Dim xDiasPagoMENSUAL As Double

                            dip = mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual

                            ' The same day formula is applied to the monthly accumulations in
                            ' mANUALES, so previous periods of the month are included.
                            xDiasPagoMENSUAL = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                            xDiasPagoMENSUAL -= mANUALES("DAUS").AcumuladoMensual - mANUALES("DIASO").AcumuladoMensual
                            xDiasPagoMENSUAL += dip

                            Dim tBono21_02R As Double
                            ' Concepts 21 and 02R are taken both for the current period and as
                            ' monthly accumulations, so they must be calculated before this
                            ' method.
                            tBono21_02R = mCONCEPTOS("21").Total + mCONCEPTOS("02R").Total + mANUALES("21").AcumuladoMensual + mANUALES("02R").AcumuladoMensual

                            Dim tSueldoDias As Double
                            tSueldoDias = xDiasPagoSEMANAL + xDiasPagoMENSUAL

                            Dim xDiasMesINICIAL As Integer
                            xDiasMesINICIAL = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            Dim tSueldoMesINICIAL02 As Double
                            Dim xGravado02 As Double
                            Dim xExento02 As Double
                            ' The daily base is UMA_Diario when Aplica_Uma is "SI", otherwise
                            ' SalarioMinimoDf.
                            tSueldoMesINICIAL02 = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exempt ceiling works out to the daily base times total days,
                            ' since ×30 / 30 cancels. With a base of 100 and 30 days the ceiling
                            ' is 3000.
                            xGravado02 = tSueldoMesINICIAL02 * 30
                            xGravado02 = xGravado02 / 30 * tSueldoDias

                            Dim xVales As Double = 0
                            ' A captured amount is used as is and is not capped. The excess over
                            ' the ceiling then becomes taxable below.
                            If .Item("45").Capturado Then
                                xVales = .Item("45").Cap1
                            Else

                                If (mTRABAJADOR.TipoFactor.Trim <> "CAD") Then
                                    ' A calculated amount is paid only in the period where
                                    ' IsMesFin is true and TipoFactor is not "CAD". Otherwise
                                    ' xVales stays 0.
                                    If (mPERIODO.IsMesFin()) Then
                                        Dim V45 As Double
                                        V45 = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", _
                                                  gPARAMS02.ValesDespensaCp, _
                                                  gPARAMS02.ValesDespensaSp)
                                        ' The rate is ValesDespensaCp for CategoriaFactor "C",
                                        ' otherwise ValesDespensaSp. It is applied to salary for
                                        ' the month's days plus the 21/02R bonuses.
                                        xVales = ((mTRABAJADOR.SueldoDiario * tSueldoDias) + tBono21_02R) * V45
                                    End If
                                    If xVales > xGravado02 Then
                                        xVales = xGravado02
                                    End If
                                End If

                            End If
                            .Item("45").Total = xVales
                            Dim xGravado As Double
                            ' The exempt part goes to concept 49 as the smaller of Total and the
                            ' ceiling. Gravado on "45" is the remainder. For example, Total 3500
                            ' with a ceiling of 3000 gives 49 = 3000 and Gravado 500.
                            xExento02 = IIf(.Item("45").Total <= xGravado02, .Item("45").Total, xGravado02)
                            .Item("49").Total = xExento02
                            .Item("45").Gravado = .Item("45").Total - .Item("49").Total

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The employee key is included here so a failure can be traced to a specific worker.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>SUBSIDIO POR INCAPACIDAD </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Without a capture, the existing Total is kept. Either way the whole amount
                    ' is taxable.
                    If .Item("46").Capturado Then .Item("46").Total = .Item("46").Cap1
                    .Item("46").Exento = 0
                    .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>AJUSTE A SUELDOS NETOS</summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Same pattern: Cap1 overrides only when captured, and the whole amount is
                ' recorded as taxable.
                If .Item("50").Capturado Then .Item("50").Total = .Item("50").Cap1
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53 Despensa
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO
                With mTRABAJADOR
                    pPERIODO = mPERIODO
                End With
                ' A captured 53 also overwrites the Total of 45 with Cap1. Otherwise 53 copies 45,
                ' so p_45_ValesDespensa must run first.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function


End Class
