' Computes individual payroll concept amounts for one worker and period. Each method reads and
' writes entries of a shared CLS_COLLECTION_CONCEPTOS keyed by concept code, together with the
' global parameters in gPARAMS02. The usual path is: if the entry is flagged Capturado, take a
' typed-in Cap value; otherwise derive the amount from day counters, the daily salary and
' parameter rates. The Total is then split into Exento and Gravado, and the exempt part is
' mirrored into companion entries such as EX31, EX40, EX42 or 49. Several methods consume totals
' written by others, so call order matters. Any exception is shown in a message box and the
' collection is left as far as the method got.
Imports System.Math
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.LOGICA.MINETRA.GEN_LOGIC
Partial Public Class CLS_DISENO
    Implements I_FORMULARIO
    ''' <summary>
    ''' When concept 31 is not captured, its existing Total is used as is and only the
    ''' exempt/taxable split below is recomputed.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTrabajador As CLS_TRABAJADORc : pTrabajador = mTRABAJADOR
            Dim pPeriodo As CLS_PERIODO : pPeriodo = mPERIODO
            Dim pConceptos As CLS_COLLECTION_CONCEPTOS : pConceptos = mCONCEPTOS
            Dim pTopeExento31 As Double

            With pConceptos
                ' A captured entry takes the first nonzero of Cap1, Cap2, Cap3 in that order. For
                ' example, Cap1 = 0 and Cap2 = 500 gives 500, and all three at zero gives 0.
                If pConceptos("31").Capturado Then
                    If pConceptos("31").Cap1 <> 0 Then
                        pConceptos("31").Total = pConceptos("31").Cap1
                    ElseIf pConceptos("31").Cap2 <> 0 Then
                        pConceptos("31").Total = pConceptos("31").Cap2
                    ElseIf pConceptos("31").Cap3 <> 0 Then
                        pConceptos("31").Total = pConceptos("31").Cap3
                    Else
                        pConceptos("31").Total = 0
                    End If
                End If
                ' Cap is 15 times the value from GetSalarioMinimo_. With 100 the cap is 1500, so a
                ' Total of 2000 gives EX31 = Exento = 1500, Gravado = 500 and PGR2 grows by 500. A
                ' Total of 1200 is fully exempt and PGR2 grows by 0.
                pTopeExento31 = GetSalarioMinimo_(pTrabajador, pPeriodo) * 15
                If pConceptos("31").Total > pTopeExento31 Then
                    pConceptos("EX31").Total = pTopeExento31
                    ' PGR2 is added to, not replaced, so it keeps whatever other code put there
                    ' and each call adds its excess again.
                    pConceptos("PGR2").Total += (pConceptos("31").Total - pConceptos("EX31").Total)
                    pConceptos("31").Exento = pTopeExento31
                    pConceptos("31").Gravado = pConceptos("31").Total - pConceptos("31").Exento
                Else
                    pConceptos("EX31").Total = pConceptos("31").Total
                    pConceptos("PGR2").Total += (pConceptos("31").Total - pConceptos("EX31").Total)
                    pConceptos("31").Exento = pConceptos("31").Total
                    pConceptos("31").Gravado = pConceptos("31").Total - pConceptos("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ' Determina el premio de puntualidad que se le da a un Trabajador
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pTrabajador As CLS_TRABAJADORc : pTrabajador = mTRABAJADOR

            Dim nSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            Dim nSalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona

            ' nDI0 sums the DINCAP, DIAST and DIASM day counters; it feeds nDAP below, so those
            ' days count toward the premium.
            Dim nDI0 As Double = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASM").Total
            Dim nDAB As Double = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total

            Dim nDNT As Double = mCONCEPTOS.Item("DNOM").Total + nDI0
            Dim nPagoNT As Double = nSalarioMinimoDf * nDNT

            With mCONCEPTOS("40")
                ' A captured premium uses Cap1 only; Cap2 and Cap3 are ignored here, unlike in
                ' p_31.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' Trab_p_punt is a comma-delimited list that needs a leading and trailing
                    ' comma. For example, ",A1,B2," matches clave "B2" through ",B2,". A match
                    ' exits immediately, so concept 40, its Exento and EX40 keep their prior
                    ' values.
                    If InStr(gPARAMS02.Trab_p_punt, "," & pTrabajador.Clave.Trim & ",") <> 0 Then Exit Function
                    Dim nDAP As Double
                    ' When PagoVigencia is "NO", DAUS days are subtracted from the paid days; any
                    ' other value pays them.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        nDAP = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + nDI0 - mCONCEPTOS.Item("DAUS").Total
                    Else
                        nDAP = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + nDI0
                    End If
                    Dim nDivider As Double
                    ' The first letter of Categoria picks the divider: "Q" gives 15, "S" gives 7,
                    ' anything else uses the period's Dias. For example, a fixed amount of 300 on
                    ' a "Q" period with nDAP = 12 gives 300 / 15 * 12 = 240.
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        nDivider = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        nDivider = 7
                    Else
                        nDivider = mPERIODO.Dias
                    End If
                    Dim nBaseVale As Double
                    ' Percentage base is daily salary times paid days plus the totals of concepts
                    ' 21, 02G, 02R and 02Q, so those must be computed before this method runs.
                    nBaseVale = mTRABAJADOR.SueldoDiario * nDAP + mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02R").Total + mCONCEPTOS.Item("02Q").Total
                    ' Category "C" tries the percentage rate Cp first and falls back to the fixed
                    ' amount Cc; every other category tries Sp then Sc. If both rates are zero,
                    ' Total keeps whatever it already held.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = nBaseVale * gPARAMS02.PremioPuntualidadCp
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = (gPARAMS02.PremioPuntualidadCc / nDivider) * nDAP
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = nBaseVale * gPARAMS02.PremioPuntualidadSp
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = (gPARAMS02.PremioPuntualidadSc / nDivider) * nDAP
                        End If
                    End If
                End If
                ' The whole premium is treated as exempt, and the same amount is copied to EX40.
                .Exento = .Total
                .Gravado = 0
                mCONCEPTOS.Item("EX40").Total = .Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    'Determina el premio de puntualidad por asistencia tomando como base el salario ordinario
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pTrabajador As CLS_TRABAJADORc : pTrabajador = mTRABAJADOR
            Dim nSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            Dim nSalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona

            Dim nDI0 As Double = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASM").Total
            Dim nDAB As Double = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
            Dim nDNT As Double = mCONCEPTOS.Item("DNOM").Total + nDI0
            Dim nPagoNT As Double = nSalarioMinimoDf * nDNT

            With mCONCEPTOS("41")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' Same comma-delimited exclusion as the punctuality premium, using the
                    ' Trab_p_asis list; a match leaves concept 41 and EX41 untouched.
                    If InStr(gPARAMS02.Trab_p_asis, "," & pTrabajador.Clave.Trim & ",") <> 0 Then Exit Function
                    Dim nDAP As Double
                    If gPARAMS02.PagoVigencia = "NO" Then
                        nDAP = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + nDI0 - mCONCEPTOS.Item("DAUS").Total
                    Else
                        nDAP = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + nDI0
                    End If
                    Dim nDivider As Double
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        nDivider = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        nDivider = 7
                    Else
                        nDivider = mPERIODO.Dias
                    End If
                    Dim nBaseVale As Double
                    nBaseVale = mTRABAJADOR.SueldoDiario * nDAP + mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02R").Total + mCONCEPTOS.Item("02Q").Total
                    ' For category "C" the percentage Cp is checked before the fixed Cc, while the
                    ' other branch checks the fixed Sc before the percentage Sp, so a worker with
                    ' both S rates set gets the fixed amount.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = nBaseVale * gPARAMS02.PremioAsistenciaCp
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaCc / nDivider) * nDAP
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaSc / nDivider) * nDAP
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = nBaseVale * gPARAMS02.PremioAsistenciaSp
                        End If
                    End If
                End If
                .Exento = .Total
                .Gravado = 0
                mCONCEPTOS.Item("EX41").Total = .Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the savings-fund contribution as a percentage of salary over paid days, caps the
    ''' exempt part by a per-day limit, and adds the exempt amount to EXEN. MOD_CALCULO "F" changes
    ''' both the day count and whether anything is paid.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            'INSERTAR AQUI LAS DECLARACIONES DE VARIABLES --------------------------------------------------
            Dim nDAP As Double
            Dim nDAC As Double = 0
            Dim nDiaA As Double = 0
            Dim nDias As Integer
            Dim nPSDRef As Double
            'INSERTAR AQUI LA PROGRAMACION DE LA FORMULA
            With mPERIODO
                Dim pTrabajador As CLS_TRABAJADORc : pTrabajador = mTRABAJADOR
                Dim pConceptos As CLS_COLLECTION_CONCEPTOS : pConceptos = mCONCEPTOS
                Dim nSalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona
                Dim nDI0 As Double = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASM").Total
                Dim nDVA As Double = pConceptos("DVAC").Total
                ' In "F" mode vacation days (DVAC) are left out of both the exempt cap and the
                ' paid days.
                If MOD_CALCULO = "F" Then
                    nDVA = 0
                End If
                ' Per-day cap is SalarioMinimoZona * 30.4 * 10 * 0.13 / 30, multiplied by the
                ' listed day counters. With a zona value of 100 this is 3952 / 30 ≈ 131.73 per
                ' day, so 15 days gives ≈ 1976.
                Dim nTopeExento As Double = nSalarioMinimoZona * 30.4 * 10 * 0.13
                nTopeExento = (nTopeExento / 30) * (pConceptos("DNOM").Total + nDVA + pConceptos("SEPD").Total + pConceptos("DPEND").Total + pConceptos("DIASO").Total + nDI0)
                nDias = .Dias


                With mCONCEPTOS("42")
                    If .Capturado Then
                        .Total = .Cap1
                        nPSDRef = .Total
                        ' In "F" mode an entry not marked IsFiniquito is zeroed and un-captured.
                        ' Later lines then see Capturado = False and store the zero as Total and
                        ' EX42.
                        If MOD_CALCULO = "F" And .IsFiniquito = False Then
                            nPSDRef = 0
                            .Cap1 = nPSDRef
                            .Cap2 = nPSDRef
                            .Cap3 = nPSDRef
                            .Total = nPSDRef
                            .Capturado = False
                        End If
                        mCONCEPTOS("42").Exento = nPSDRef
                        mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento
                    Else
                        ' Department and position exclusions use the same ",clave," comma-list
                        ' match; a match exits before any total or EXEN change.
                        If InStr(gPARAMS02.NoPagaFondoDepto, "," & pTrabajador.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaFondoPuesto, "," & pTrabajador.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                        nDAP = pConceptos("DVIG").Total + nDVA + pConceptos("SEPD").Total + pConceptos("DPEND").Total + nDI0
                        nDAC = nDVA + pConceptos("DIASC").Total + pConceptos("DPEND").Total + pConceptos("SEPD").Total + nDI0
                        nDiaA = pConceptos("DAUS").Total - pConceptos("DIASO").Total
                        ' Paid days are DVIG plus nDAC, minus (DAUS − DIASO), so DIASO days offset
                        ' absences. For example, DVIG 15, nDAC 0, DAUS 3, DIASO 1 gives 15 − 2 =
                        ' 13; a negative result is clamped to 0 on the next line.
                        nDAP = pConceptos("DVIG").Total + nDAC - nDiaA
                        If nDAP <= 0 Then nDAP = 0
                        Dim nPorcFonAho As Double
                        ' TipoTrabajador starting with "S" uses FondoAhorroSp; anything else,
                        ' including an empty value, uses FondoAhorroCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            nPorcFonAho = gPARAMS02.FondoAhorroSp
                        Else
                            nPorcFonAho = gPARAMS02.FondoAhorroCp
                        End If
                        ' For example, SueldoDiario 200, 15 days, concepts 21 and 02R at zero and
                        ' a rate of 0.13 give (3000 + 0) * 0.13 = 390.
                        nPSDRef = (pTrabajador.SueldoDiario * nDAP + pConceptos("21").Total + pConceptos("02R").Total) * nPorcFonAho
                        ' Cap1 of a computed entry holds the day count used, not an amount.
                        pConceptos("42").Cap1 = nDAP
                        pConceptos("42").Total = nPSDRef
                        If MOD_CALCULO = "F" And .IsFiniquito = False Then
                            nPSDRef = 0
                            .Cap1 = nPSDRef
                            .Cap2 = nPSDRef
                            .Cap3 = nPSDRef
                            .Total = nPSDRef
                            .Capturado = False
                        End If
                    End If
                    ' For a computed entry Total is replaced by the capped value, so Gravado ends
                    ' at 0. A captured entry keeps its typed Total and only Exento is capped:
                    ' captured 2500 with a cap of 1976 gives Exento 1976 and Gravado 524.
                    If nPSDRef > nTopeExento Then nPSDRef = nTopeExento
                    If Not .Capturado Then mCONCEPTOS("42").Total = nPSDRef
                    mCONCEPTOS("EX42").Total = nPSDRef
                    ' EXEN is added to, not set, so every call adds this exempt amount again on
                    ' top of what EXEN already holds.
                    mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX42").Total
                    mCONCEPTOS("42").Exento = nPSDRef
                    mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured entry takes the first nonzero Cap; otherwise Total comes from balance "54" in
    ''' mSALDOS when that entry exists, and is left unchanged when it does not. The refund is
    ''' neither exempt nor taxable here.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pCapturas As CLS_COLLECTION_CONCEPTOS : pCapturas = mANUALES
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
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as concept 44, reading balance "54A" into concept 44A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pCapturas As CLS_COLLECTION_CONCEPTOS : pCapturas = mANUALES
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
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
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
    ''' Concept 44Z collects 44, 44A and 28 into one amount, so it must run after the methods that
    ''' fill those three.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        ' With Capturado set and all three Cap values at zero, 44Z keeps its
                        ' previous Total.
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' Source concepts are zeroed after being summed so the same money is not paid
                ' twice; a second call would then sum zeros.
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
    'Se separan las variables de dias acumulados y dias del periodo.
    ' Determina los vales de Despensa que se le dan a un Trabajador
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pCapturas As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' nDAP12 is DVIG + DVAC + SEPD + DPEND − (DAUS − DIASO) + nDI0. The compound "-="
            ' subtracts the difference, so DIASO days are effectively added back.
            Dim nDI0 As Double = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASM").Total
            'nDAP12 = Dias fijos de la Quincena
            Dim nDAP12 As Double = pConceptos.Item("DVIG").Total + pConceptos.Item("DVAC").Total + pConceptos.Item("SEPD").Total + pConceptos.Item("DPEND").Total
            nDAP12 -= pConceptos.Item("DAUS").Total - pConceptos.Item("DIASO").Total
            nDAP12 += nDI0
            ' A worker hired inside the period instead gets the inclusive day count from hire date
            ' to period end, replacing the sum above. For example, hired on the 10th with the
            ' period ending on the 15th gives 6.
            If pTrabajador.FechaIngreso >= pPeriodo.FechaInicial And pTrabajador.FechaIngreso <= pPeriodo.FechaFinal Then
                nDAP12 = DateDiff(DateInterval.Day, pTrabajador.FechaIngreso, pPeriodo.FechaFinal) + 1
            End If
            ' Accumulated figures come from AcumuladoMensual of mANUALES, so nDAPA covers earlier
            ' periods of the month plus this one.
            Dim nDI0A As Double = pCapturas("DINCAP").AcumuladoMensual + pCapturas("DIAST").AcumuladoMensual + pCapturas("DIASM").AcumuladoMensual
            'nDAP12A =Dias acumulados de la Quincena
            Dim nDAP12A As Double = pCapturas("DVIG").AcumuladoMensual + pCapturas("DVAC").AcumuladoMensual + pCapturas("SEPD").AcumuladoMensual + pCapturas("DPEND").AcumuladoMensual
            nDAP12A -= pCapturas("DAUS").AcumuladoMensual - pCapturas("DIASO").AcumuladoMensual
            nDAP12A += nDI0A
            ' The base adds concepts 21 and 02R for this period and their monthly accumulations.
            Dim nBaseVale As Double = pConceptos.Item("21").Total + pConceptos.Item("02R").Total + pCapturas("21").AcumuladoMensual + pCapturas("02R").AcumuladoMensual
            'nDAPA = Dias Acumulados + Dias del Periodo
            Dim nDAPA As Double = nDAP12 + nDAP12A

            Dim nDiasMes As Integer = Date.DaysInMonth(Year(pPeriodo.FechaInicial), Month(pPeriodo.FechaInicial))
            ' Daily cap uses UMA_Diario only when Aplica_Uma is exactly "SI"; otherwise it uses
            ' SalarioMinimoDf.
            Dim nValeXDiaDF As Double = IIf(pTrabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim nTopeExento As Double = (nValeXDiaDF * 30)
            ' Multiplying by 30 and dividing by 30 cancels, so the cap is the daily value times
            ' nDAPA. For example, 100 * 30 days = 3000.
            nTopeExento = (nTopeExento / 30) * nDAPA

            Dim nPSDRef As Double = 0
            Dim nValeLiquidoCp As Double

            '20/07/2018 TICKET #880826.  Se habilita la posibilidad de capturar el concepto 
            If pConceptos("45").Capturado Then
                ' A captured voucher uses Cap1 and skips the CAD, month-end and cap checks, so
                ' Total may exceed nTopeExento.
                nPSDRef = pConceptos("45").Cap1
            Else
                ' Workers with TipoFactor "CAD" get 0 unless the concept is captured.
                If pTrabajador.TipoFactor.Trim <> "CAD" Then
                    ' Vouchers are computed only on the period flagged IsMesFin; earlier periods
                    ' of the month leave nPSDRef at 0, and the month-end period pays on all
                    ' accumulated days.
                    If pPeriodo.IsMesFin Then
                        '25/07/2018 Se separan los parametros para la categoria C o la categoria S
                        nValeLiquidoCp = IIf(pTrabajador.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)
                        ' Category "C" uses ValesDespensaCp and any other category uses
                        ' ValesDespensaSp. For example, SueldoDiario 200, nDAPA 30, base 0 and a
                        ' rate of 0.1 give 600.
                        nPSDRef = (pTrabajador.SueldoDiario * nDAPA + nBaseVale) * nValeLiquidoCp
                    End If
                    If nPSDRef > nTopeExento Then nPSDRef = nTopeExento
                End If
            End If
            pConceptos("45").Total = nPSDRef
            ' Exento is the Total up to the cap and Gravado is the excess. A captured 3500 with a
            ' cap of 3000 gives Exento 3000 and Gravado 500.
            pConceptos("45").Exento = IIf(pConceptos("45").Total <= nTopeExento, pConceptos("45").Total, nTopeExento)
            pConceptos("45").Gravado = pConceptos("45").Total - pConceptos("45").Exento

            ' Concept 49 receives only the exempt part of the vouchers.
            pConceptos("49").Total = pConceptos("45").Exento
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' An uncaptured entry keeps the Total it already had; either way the whole amount is marked
    ''' taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pTrabajador As CLS_TRABAJADORc : pTrabajador = mTRABAJADOR
                If .Item("46").Capturado Then
                    .Item("46").Total = .Item("46").Cap1
                End If
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as concept 46: captured Cap1 or the existing Total, all of it taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Capturado Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Links concept 53 to concept 45, so it must run after p_45_ValesDespensa.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pTrabajador As CLS_TRABAJADORc : pTrabajador = mTRABAJADOR
                Dim pPeriodo As CLS_PERIODO : pPeriodo = mPERIODO
                ' A captured 53 also overwrites the Total of 45 with Cap1. Only Total changes;
                ' 45's Exento, Gravado and concept 49 keep the values p_45 set. When not captured,
                ' 53 simply mirrors 45's Total.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
End Class
