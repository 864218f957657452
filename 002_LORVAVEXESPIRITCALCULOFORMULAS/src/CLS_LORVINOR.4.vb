' Computes payroll concept amounts for one worker and period. Results are written into the Total,
' Exento and Gravado fields of entries in the passed concept collection; nothing is returned. Most
' methods first honour a manually captured amount when Capturado is set, and otherwise derive it
' from other concepts, the daily salary, gPARAMS02 parameters, absence rows in gdtFALTAS, saved
' balances or annual accumulations. Several methods add into shared accumulator entries (PGR1,
' PGR2, PGR3, EXEN). Some read or clear entries that other methods fill, so call order matters:
' p_41 can zero concept 40, and p_44Z consumes and zeroes 44, 44A and 28. Any exception is shown
' in a message box and leaves the collection partly updated.
#Region "IMPORTS"
Imports LORVAVEX.ESPIRIT.CALCULO
#End Region

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO
    ''' <summary>
    ''' Aguinaldo (concept 30) splits the amount into an exempt part, capped by a ceiling of thirty
    ''' minimum wages that is shared across the year, and a taxed part that is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Holds the exemption ceiling that is left after subtracting this year's earlier EX30
        ' exemptions.
        Dim SalarioMinimoSem As Double

        Try

            With mCONCEPTOS

                'FORMULA PARA EL EXENTO DE AGUINALDO

                '30**AGUINALDO
                If .Item("30").Capturado = True Then
                    ' When captured, Cap1 is a day count priced at the daily salary, and Cap2 is
                    ' only used as a flat amount when Cap1 is zero.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' When not captured, the same Cap1 times daily salary rule still applies, so a
                    ' zero Cap1 gives a zero total.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If


                ' Thirty times the minimum wage from GetSalarioMinimo_ is the yearly ceiling
                ' before earlier exemptions are deducted.
                SalarioMinimoSem = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                'Para sueldos menores al programado y mayores al minimo
                SalarioMinimoSem = SalarioMinimoSem - mANUALES("EX30").AcumuladoAnual
                ' After deducting the EX30 amount accumulated in mANUALES, the ceiling is floored
                ' at zero, so once the year's exemption is used up the whole aguinaldo becomes
                ' taxable.
                SalarioMinimoSem = IIf(SalarioMinimoSem < 0, 0, SalarioMinimoSem)
                ' Example: Cap1 15 at salary 200 gives a total of 3000. With a minimum of 100 the
                ' ceiling is 3000, and less 1000 already exempt it is 2000. EX30 is then 2000,
                ' Gravado is 1000 and PGR2 grows by 1000.
                If .Item("30").Total > SalarioMinimoSem Then
                    .Item("EX30").Total = SalarioMinimoSem
                    ' PGR2 is accumulated with += rather than assigned, so it adds to whatever
                    ' earlier concepts left there.
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = SalarioMinimoSem
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' The whole amount fits under the remaining ceiling, so it is fully exempt,
                    ' PGR2 grows by zero and Gravado is zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            ' The calculation stops at the failing step, and earlier assignments remain in the
            ' collection.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PTU payment (concept 31) has a ceiling of fifteen minimum wages and, unlike p_30, does not
    ''' deduct exemptions from earlier periods. The taxed excess goes to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SalarioMinimoSem As Double

        Try

            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS

                        '31**PTU_PAGO_
                        If .Item("31").Capturado Then
                            ' The first nonzero of Cap1, Cap2 and Cap3 wins. When Capturado is
                            ' false the total is left as it already stood.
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


                        ' Example: a minimum of 100 gives a ceiling of 1500.
                        SalarioMinimoSem = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        ' Continuing the example, a total of 2000 gives EX31 and Exento of 1500,
                        ' Gravado of 500, and PGR3 grows by 500. A total of 1200 is fully exempt
                        ' and adds nothing to PGR3.
                        If .Item("31").Total > SalarioMinimoSem Then
                            .Item("EX31").Total = SalarioMinimoSem
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = SalarioMinimoSem
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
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
    ''' PTU compensation (31A) is fully taxable and is added whole to PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                'FORMULA SIN PARAMETROS
                ' --------------------------------------------------

                '31A**COMPENSACION_PTU_
                If .Item("31A").Capturado Then
                    ' A nonzero Cap3 is taken as the amount. Otherwise Cap1 times Cap2 is used,
                    ' for example 10 times 250 gives 2500. An uncaptured entry keeps its existing
                    ' total.
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If

                ' The entire total goes into PGR2 because Exento is fixed at zero just below.
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Retirement gratuity (32B) is fully taxable and is added to PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim x As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                '32B**GRATIF_RETIRO_
                If mCONCEPTOS.Item("32B").Capturado Then
                    ' Only Cap1 and Cap2 are consulted; Cap3 plays no part here. When not
                    ' captured, the total is left unchanged.
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                ' x is the PGR2 entry from the collection, and the 32B total is added to its
                ' running Total.
                x = .Item("PGR2")
                x.Total = x.Total + .Item("32B").Total

                ' A zero exemption makes Gravado equal the total.
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Punctuality premium (40): a captured amount is used as is. Otherwise the premium is derived
    ''' from paid days and the daily salary, and it is cancelled by absences in the period.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim SalarioMinimoSem As Double
        Dim DiasNaturales As Double
        Dim RESTO As Double
        Dim WFaltas As Integer
        Dim dtFaltas() As DataRow
        Dim y As CLS_CONCEPTO
        Dim x As CLS_PERIODO
        Try
            Dim DR As Double

            x = mPERIODO
            Dim y1 As CLS_TRABAJADORc
            ' y1 and x are the worker and period used to build the absence filters.
            y1 = mTRABAJADOR
            SalarioMinimoSem = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS


                'FORMULA PARA TOTAL

                y = .Item("40")

                '40**PREMIO_PUNTUALIDAD
                If y.Capturado Then
                    If y.Cap1 <> 0 Then
                        y.Total = y.Cap1
                    ElseIf y.Cap2 <> 0 Then
                        y.Total = y.Cap2
                    ElseIf y.Cap3 <> 0 Then
                        y.Total = y.Cap3
                    Else
                        y.Total = 0
                    End If
                Else
                    'Para checar los días de falta
                    Dim str_busca As String
                    ' Builds a DataTable.Select filter for this worker's trimmed key, with fha194
                    ' between the period's first and last dates formatted dd/MM/yyyy, and row type
                    ' R.
                    str_busca = "(cve146='" & _
                                                   y1.Clave.Trim & _
                                                   "') and (fha194>='" & _
                                                   Format(x.FechaInicial, "dd/MM/yyyy") & _
                                                   "' and fha194<='" & _
                                                   Format(x.FechaFinal, "dd/MM/yyyy") & _
                                                    "') and (tipo ='R')"

                    ' Only the number of matching rows is used from the selection.
                    dtFaltas = gdtFALTAS.Select(str_busca)


                    DR = dtFaltas.Length

                    str_busca = "(cve146='" & _
                                                   y1.Clave.Trim & _
                                                   "') and (fha194>='" & _
                                                   Format(x.FechaInicial, "dd/MM/yyyy") & _
                                                   "' and fha194<='" & _
                                                   Format(x.FechaFinal, "dd/MM/yyyy") & _
                                                    "') and (tipo IN ('F','S'))"

                    ' Same worker and date range but types F or S. A single such row is enough to
                    ' cancel the premium below.
                    dtFaltas = gdtFALTAS.Select(str_busca)

                    WFaltas = dtFaltas.Length

                    'DIAS NATURALES
                    DiasNaturales = y1.SueldoDiario * (.Item("DVIG").Total + _
                                                    .Item("DVAC").Total + _
                                                    .Item("DIASC").Total - _
                                                    .Item("DAUS").Total)

                    ' The base is the daily salary times DVIG plus DVAC plus DIASC minus DAUS. For
                    ' example, salary 200 with 7, 0, 0 and 1 gives 1200. A trimmed CategoriaFactor
                    ' of C selects the Cp factor, and any other value selects Sp.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        y.Total = DiasNaturales * gPARAMS02.PremioPuntualidadCp
                    Else
                        y.Total = DiasNaturales * gPARAMS02.PremioPuntualidadSp
                    End If

                    RESTO = DR / 3

                    ' This check sits inside the uncaptured branch, so a captured premium is never
                    ' cancelled. Otherwise a DIASR total of 3 or more, or any F/S absence, zeroes
                    ' the premium.
                    If mCONCEPTOS.Item("DIASR").Total >= 3 Or WFaltas > 0 Then
                        y.Total = 0
                    End If
                End If

                ' The premium is fully taxable.
                y.Exento = 0
                y.Gravado = y.Total - y.Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Attendance premium (41) is computed the same way as p_40 but with the PremioAsistencia
    ''' factors. Its cancellation rule also zeroes concept 40, so it must run after p_40 for that to
    ''' take effect.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim SalarioMinimoSem As Double
        Dim RESTO As Double
        Dim WFaltas As Integer
        Dim DiasFaltas As Double
        Dim dtFaltas() As DataRow
        Dim y As CLS_CONCEPTO
        Dim x As CLS_PERIODO
        Try
            Dim DFALTA As Double
            x = mPERIODO
            Dim y1 As CLS_TRABAJADORc
            y1 = mTRABAJADOR
            ' SalarioMinimoSem receives the DF minimum parameter.
            SalarioMinimoSem = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS
                y = .Item("41")

                '41**PREMIO_ASISTENCIA
                If y.Capturado Then
                    If y.Cap1 <> 0 Then
                        y.Total = y.Cap1
                    ElseIf y.Cap2 <> 0 Then
                        y.Total = y.Cap2
                    ElseIf y.Cap3 <> 0 Then
                        y.Total = y.Cap3
                    Else
                        y.Total = 0
                    End If
                Else

                    Dim str_busca As String
                    ' The filter has the same shape as in p_40: worker key, the period's date
                    ' range, and type R.
                    str_busca = "(cve146='" & _
                                                   y1.Clave.Trim & _
                                                   "') and (fha194>='" & _
                                                   Format(x.FechaInicial, "dd/MM/yyyy") & _
                                                   "' and fha194<='" & _
                                                   Format(x.FechaFinal, "dd/MM/yyyy") & _
                                                    "') and (tipo ='R')"

                    dtFaltas = gdtFALTAS.Select(str_busca)
                    ' DiasFaltas keeps the count of R rows.
                    DiasFaltas = dtFaltas.Length

                    str_busca = "(cve146='" & _
                                                   y1.Clave.Trim & _
                                                   "') and (fha194>='" & _
                                                   Format(x.FechaInicial, "dd/MM/yyyy") & _
                                                   "' and fha194<='" & _
                                                   Format(x.FechaFinal, "dd/MM/yyyy") & _
                                                    "') and (tipo IN ('F','S'))"

                    ' This selects F or S rows in the period. When the premium is captured this
                    ' query is skipped and WFaltas stays 0.
                    dtFaltas = gdtFALTAS.Select(str_busca)
                    WFaltas = dtFaltas.Length

                    'DIAS NATURALES
                    DFALTA = y1.SueldoDiario * (.Item("DVIG").Total + _
                                                    .Item("DVAC").Total + _
                                                    .Item("DIASC").Total - _
                                                    .Item("DAUS").Total)

                    ' The base is the daily salary times (DVIG + DVAC + DIASC − DAUS).
                    ' CategoriaFactor C picks PremioAsistenciaCp, and any other value picks
                    ' PremioAsistenciaSp.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        y.Total = DFALTA * gPARAMS02.PremioAsistenciaCp
                    Else
                        y.Total = DFALTA * gPARAMS02.PremioAsistenciaSp
                    End If

                End If

                RESTO = DiasFaltas / 4

                'PREGUNTA SI NO TOMO MAS DE 3 DIAS DE FALTA
                'SI NO FALTO NI UN DIA
                If mCONCEPTOS.Item("DIASR").Total >= 4 Or WFaltas > 0 Then
                    ' This check lies outside the capture branch, so it also cancels captured
                    ' amounts. For a captured premium only a DIASR total of 4 or more can trigger
                    ' it, because WFaltas was never counted.
                    y.Total = 0
                    ' Concept 40 is cleared as well, and its Gravado is recomputed against the
                    ' Exento that 40 already carries.
                    mCONCEPTOS.Item("40").Total = 0
                    mCONCEPTOS.Item("40").Gravado = mCONCEPTOS.Item("40").Total - mCONCEPTOS.Item("40").Exento
                End If

                ' The attendance premium is fully taxable.
                y.Exento = 0
                y.Gravado = y.Total - y.Exento

            End With

        Catch ex As Exception
            ' Shows the error message for a failure in this calculation.
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Savings fund contribution (42) is either captured or derived from vigent days, the daily
    ''' salary and a worker-type rate. It is then capped by an exemption ceiling, recorded in EX42
    ''' and added to EXEN, and left with no taxed part.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal MOD_CALCULO As String)

        Dim DiasAporta As Double
        Dim DiasVigentes As Double
        Dim DiaCalculo As Integer
        Dim Minimo As Double
        Dim Agui As Double
        Dim FAoPD As Double = 0
        Dim FAoSD As Double = 0
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' Minimo is the minimum wage that the exemption ceiling is built from.
                        Minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        'tope del exento
                        Agui = Minimo * 30.4166 * 10 * 0.13
                        ' Example: a Minimo of 100 gives 100 × 30.4166 × 10 × 0.13 = 3954.158, and
                        ' halving it gives a ceiling of 1977.079.
                        Agui = Agui / 2

                        DiaCalculo = mPERIODO.Dias

                        '42**FONDO_AHORRO 
                        If mCONCEPTOS.Item("42").Capturado Then
                            ' When captured, a nonzero Cap1 is the amount itself, and a zero Cap1
                            ' means no contribution.
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                DiasAporta = mCONCEPTOS.Item("42").Total
                            Else
                                DiasAporta = 0
                                mCONCEPTOS.Item("42").Total = DiasAporta
                            End If
                            ' In finiquito mode (MOD_CALCULO F), an entry not marked IsFiniquito
                            ' has all three Caps and Total wiped and Capturado cleared, so it
                            ' contributes zero.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                DiasAporta = 0
                                mCONCEPTOS.Item("42").Cap1 = DiasAporta
                                mCONCEPTOS.Item("42").Cap2 = DiasAporta
                                mCONCEPTOS.Item("42").Cap3 = DiasAporta
                                mCONCEPTOS.Item("42").Total = DiasAporta
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            .Item("42").Exento = DiasAporta
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        Else

                            DiasVigentes = .Item("DVIG").Total + _
                                             .Item("DVAC").Total + .Item("SEPD").Total

                            'DIAS QUE NO APORTAN
                            FAoPD = .Item("DVAC").Total + _
                                                           .Item("DIASC").Total + _
                                                           .Item("DPEND").Total + _
                                                           .Item("DDESC").Total + .Item("SEPD").Total

                            FAoSD = .Item("DAUS").Total

                            ' The vigent days are DVIG plus DVAC plus DIASC, less absences in
                            ' DAUS.
                            DiasVigentes = .Item("DVIG").Total + _
                                             .Item("DVAC").Total + _
                                             .Item("DIASC").Total - FAoSD

                            ' Floors negative day counts at zero so the contribution cannot turn
                            ' negative.
                            If DiasVigentes <= 0 Then
                                DiasVigentes = 0
                            End If

                            Dim Aporta As Double

                            ' The first character of the trimmed TipoTrabajador chooses the rate:
                            ' S selects FondoAhorroSp, and anything else, including an empty
                            ' value, selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                Aporta = gPARAMS02.FondoAhorroSp
                            Else
                                Aporta = gPARAMS02.FondoAhorroCp
                            End If

                            ' Example: salary 300 × 7 days × rate 0.13 gives 273.
                            DiasAporta = mTRABAJADOR.SueldoDiario * DiasVigentes * Aporta

                            ' Cap1 keeps the day count, so the derived entry shows the days behind
                            ' the amount.
                            .Item("42").Cap1 = DiasVigentes
                            .Item("42").Total = DiasAporta

                            ' This finiquito reset repeats the captured branch's rule for derived
                            ' amounts.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                DiasAporta = 0
                                mCONCEPTOS.Item("42").Cap1 = DiasAporta
                                mCONCEPTOS.Item("42").Cap2 = DiasAporta
                                mCONCEPTOS.Item("42").Cap3 = DiasAporta
                                mCONCEPTOS.Item("42").Total = DiasAporta
                                mCONCEPTOS.Item("42").Capturado = False
                            End If


                        End If

                        'si el resultado total pasa el exento se ajusta al exento
                        If DiasAporta > Agui Then : DiasAporta = Agui
                        End If


                        ' After the cap, Total and EX42 are equal. With a ceiling of 1977.079, a
                        ' contribution of 2500 becomes 1977.079 while 273 stays 273. Because the
                        ' EXEN accumulation that follows uses +=, each call adds again.
                        .Item("42").Total = DiasAporta
                        .Item("EX42").Total = DiasAporta

                        'Monto de Exento
                        .Item("EXEN").Total += .Item("EX42").Total
                        ' Exento equals the total, so Gravado is always zero.
                        .Item("42").Exento = DiasAporta
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                    End With

                End With
            End With

        Catch ex As Exception
            ' The cap and the EXEN accumulation are skipped if an earlier step fails.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Savings fund interest (42A) is taken only from captured values, and neither exempt nor taxed
    ''' portions are recorded.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            '42A**INTERESES_FONDO_AHORRO
            With mCONCEPTOS.Item("42A")
                ' An uncaptured entry keeps its existing total. When captured, the first nonzero
                ' Cap is used, or zero if none.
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
                ' Both parts are forced to zero whatever the total.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fuel vouchers (43) read the Caps without checking Capturado, and the whole amount is added
    ''' to PGR1 as taxable income.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                '43**VALES_GASOLINA_
                If .Item("43").Cap1 <> 0 Then
                    ' If all three Caps are zero, Total keeps its previous value, which is still
                    ' added to PGR1.
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If

                ' PGR1 accumulates with +=.
                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Refund of the worker's savings fund (44) uses the captured amount, or otherwise the saved
    ''' balance under key 54.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mANUALES

                '44**DEVOLUCION_FONDO a EX TRABAJADOR
                With mCONCEPTOS.Item("44")
                    ' The first nonzero captured Cap is used, or zero if all are zero.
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
                        ' When no balance 54 exists, the total is left as it was.
                        If Not mSALDOS("54") Is Nothing Then
                            .Total = mSALDOS("54").Saldo
                        End If
                    End If

                    ' The refund carries neither exempt nor taxed amounts.
                    .Exento = 0
                    .Gravado = 0
                End With

            End With

        Catch ex As Exception

            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' Refund of the employer's savings fund (44A) follows p_44 but reads the balance under key
    ''' 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mANUALES

                '44A**DEVOLUCION_FONDO a EX EMPRESA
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
                        ' If balance 54A is missing, Total stays unchanged.
                        If Not mSALDOS("54A") Is Nothing Then
                            .Total = mSALDOS("54A").Saldo
                        End If
                    End If

                    ' Exento and Gravado are both zeroed, whatever the total.
                    .Exento = 0
                    .Gravado = 0
                End With

            End With

        Catch ex As Exception

            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' Writes the same entry 43 that p_43_ValesGasolina_ uses. The amount is captured, or derived
    ''' from the annual accumulation of 54 minus half of concept 71. Exento and Gravado are not
    ''' touched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            '43**LIQUIDACION_FONDO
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
                    ' Example: an accumulated 3000 with 71 at 400 gives 2800.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' Counterpart of p_43_LiquidacionFondoAhorroTrabajador for entry 43A, using the annual
    ''' accumulation of 54A instead of 54. Exento and Gravado are not set.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            '43A**DEVOLUCION_FONDO a EMPRESA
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
                    ' Example: 5000 accumulated in 54A this year with 800 in 71 gives 4600.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)

                End If
            End With

        Catch ex As Exception

            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' Savings liquidation (44Z) merges 44, 44A and 28 into a single entry and clears them. It must
    ''' run after the methods that fill those three entries.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS


                'FORMULA PARA EL TOTAL
                ' --------------------------------------------------

                '44Z**AHORRO
                If .Item("44Z").Capturado Then
                    ' A captured entry whose three Caps are all zero keeps its previous total,
                    ' because this chain has no final Else.
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 at 1500, 44A at 1500 and 28 at 200 give 3200.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' These entries are zeroed even when 44Z was captured, so their amounts appear
                ' only through 44Z.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The merged amount is recorded with no exempt or taxed part.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With

        Catch ex As Exception
            ' A failure before the zeroing leaves 44, 44A and 28 with their amounts.
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function


End Class
