' Computes payroll perception concepts, including several used in settlements (finiquitos), and
' writes each result into a concept collection keyed by code. Each function fills Total, Exento
' and Gravado on one concept, and several also add to running accumulators such as PGR1, PGR2,
' PERC and EXEN, or set EX42, EX44 and EX49. The formulas read Totals of concepts filled earlier
' (01, 05, 14, 20, DNETO, and the day counters DVIG, DVAC, DICG, DPEND, DAUS) and settings on the
' shared gPARAMS02 object. Those concepts must therefore be filled first, and calling a function
' twice adds its amount to the accumulators twice. A captured concept takes the first nonzero of
' Cap1, Cap2 and Cap3; otherwise a formula applies. Any exception is shown in a message box naming
' the function, and any values written before the failure remain.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO
#Region "Funciones de Percepciones"

#Region " Funciones de Finiquito"
    ''' <summary>
    ''' Handles concept 32B in a settlement. Only the captured case computes anything; when the
    ''' concept is not captured, Total keeps whatever value it already had. Exento, Gravado and the
    ''' accumulators are not touched here.
    ''' </summary>
    Public Function p_32B_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            With mCONCEPTOS("32B")
                If .Capturado Then
                    ' Cap1 is read as a count of days at the worker's daily salary. For example,
                    ' Cap1 = 10 with SueldoDiario = 500 gives 5000. Cap2 and Cap3 are taken as
                    ' ready amounts.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GratificacionRetiro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 33. The daily base is capped at twice the value returned by
    ''' GetSalarioMinimo_ for this worker and period, and that cap applies in both the captured and
    ''' the formula branch.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            With mCONCEPTOS("33")
                Dim Salario As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' For example, with Salario = 200 and SueldoDiario = 500, the daily salary
                        ' is above the 400 limit, so 400 is used. Cap1 = 12 then gives 4800.
                        If (mTRABAJADOR.SueldoDiario > Salario * 2) Then
                            .Total = .Cap1 * (Salario * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a captured amount, the days come from mFINIQUITO.PrimaAntiguedad and
                    ' are multiplied by the worker's Antiguedad. Those days are also stored in
                    ' Cap1 so they can be seen afterwards. For example, Salario 200, SueldoDiario
                    ' 500, PrimaAntiguedad 12 and Antiguedad 3 give 400 * 12 * 3 = 14400.
                    If (mTRABAJADOR.SueldoDiario > Salario * 2) Then
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = Salario * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' A second handler for 32B that, unlike p_32B_GratificacionRetiro, takes Cap1 as an amount
    ''' rather than as days. It then adds the result to PGR2 and marks all of it as taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Try

            mCON = mCONCEPTOS

            ' When 32B is not captured, its Total is left as it was, and that existing value is
            ' still added to PGR2 below.
            With mCONCEPTOS("32B")
                If .Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                Else
                End If
            End With

            'Sumatoria de Percepciones  
            With mCON("PGR2")
                ' Uses +=, so PGR2 must be zeroed before the run, and each call adds 32B once
                ' more.
                .Total += mCON("32B").Total
            End With

            'Determinando el Exento y el Gravado 
            mCONCEPTOS("32B").Exento = 0
            ' Exento is forced to 0, so Gravado always equals Total for this concept.
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Computes the punctuality bonus, concept 40. The order of rules is: a captured amount first,
    ''' then exclusion of listed workers, then zeroing on any absence, then a fixed or percentage
    ''' amount chosen by worker type. Afterwards the result is added to PGR1 and PERC.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTRA As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mI003 As System.Data.DataRow()
        Dim nSalarioMinimo As Double
        Dim nTipo As String

        Try

            mCON = mCONCEPTOS

            mTRA = mTRABAJADOR
            mPER = mPERIODO

            ' Sums four absence counters: DAUS, DIPE, DIAST and DINCAP. Any total of 1 or more
            ' removes the bonus completely; partial proration is not done.
            Dim ausentismos As Double = mCON.Item("DAUS").Total + mCON.Item("DIPE").Total + mCON.Item("DIAST").Total + mCON.Item("DINCAP").Total
            '==============================================

            'Asignando las Variable de la Deduccion Global


            With mCON("40")
                If .Capturado Then
                    ' If all three captures are zero, Total is not assigned and keeps its previous
                    ' value, which is then still added to PGR1 and PERC.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                Else

                    ' Trab_p_punt is a list of worker keys. The key is wrapped in commas so that
                    ' only whole entries match; the list therefore needs a comma at both ends. For
                    ' example, ",12,15," matches key 12 but not key 1.
                    If InStr(gPARAMS02.Trab_p_punt, "," & mTRA.Clave.Trim & ",") <> 0 Then
                        ' The jump goes past the accumulation and the exempt/taxable split, so an
                        ' excluded worker's 40 keeps its existing Total and adds nothing to PGR1
                        ' or PERC.
                        GoTo Siguiente_1
                    End If

                    If ausentismos >= 1 Then
                        .Total = 0
                    Else
                        nSalarioMinimo = GetSalarioMinimo_(mTRA, mPER)
                        ' Types SA and SB use the S* parameters and every other type uses the C*
                        ' parameters. Within each group, a nonzero fixed amount takes precedence
                        ' over the percentage.
                        If mTRA.TipoTrabajador.Trim = "SA" Or mTRA.TipoTrabajador.Trim = "SB" Then
                            If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc
                            ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                ' Percentage mode applies to concepts 01 + 05 + 20. For example,
                                ' 3000 + 250 + 0 with a percentage of 0.1 gives 325. If both
                                ' parameters for the type are zero, Total is left untouched.
                                .Total = (mCON.Item("01").Total _
                                 + mCON.Item("05").Total + mCON.Item("20").Total) * gPARAMS02.PremioPuntualidadSp
                            End If

                        Else '-----> TIPO DE TRABAJADOR
                            If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                .Total = (mCON.Item("01").Total _
                                 + mCON.Item("05").Total + mCON.Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                            End If
                        End If '-----> TIPO DE TRABAJADOR

                        ' This repeats the selection made above, so the DNETO multiplication
                        ' happens only when the fixed amount was the branch taken, and never for
                        ' the percentage result.
                        If ((mTRA.TipoTrabajador.Trim = "SA" Or mTRA.TipoTrabajador.Trim = "SB") And gPARAMS02.PremioPuntualidadSc <> 0) _
                           Or (Not (mTRA.TipoTrabajador.Trim = "SA" Or mTRA.TipoTrabajador.Trim = "SB") And gPARAMS02.PremioPuntualidadCc <> 0) Then
                            ' When the fixed amount for the worker's type is used, the total is
                            ' multiplied by DNETO. For example, 50 * 15 = 750.
                            .Total = .Total * mCON("DNETO").Total
                        End If
                    End If

                End If

                '=====================================


            End With

            'Sumatoria de las Percepciones (CONCEPTOS GLOBALES) 
            With mCON("PGR1")
                ' PGR1 and PERC both accumulate with +=, so they must be reset before the run and
                ' this function called once per worker.
                .Total += mCON("40").Total '
            End With

            With mCON("PERC")
                .Total += mCON("40").Total '
            End With

            'Determinando el Exento y el Gravado 
            mCON("40").Exento = 0
            mCON("40").Gravado = mCON("40").Total - mCON("40").Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
' Target of the exclusion jump; the function then ends without returning a value.
Siguiente_1:
    End Function

    ''' <summary>
    ''' Computes the attendance bonus, concept 41, with the same structure as
    ''' p_40_PREMIO_PUNTUALIDAD_. It uses its own exclusion list Trab_p_asis and the
    ''' PremioAsistencia parameters.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTRA As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mI003 As System.Data.DataRow()
        Dim nSalarioMinimo As Double
        Dim nTipo As String

        Try

            mCON = mCONCEPTOS

            mTRA = mTRABAJADOR
            mPER = mPERIODO

            'Asignando las Variable de la Deduccion Global
            Dim ausentismos As Double = mCON.Item("DAUS").Total + mCON.Item("DIPE").Total  'DIAS AUSENTISMO MAS INASISTENCIAS PERMISO ECON.

            ' As with concept 40, a captured concept whose three captures are all zero keeps its
            ' previous Total, and that value is still accumulated.
            With mCON("41")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                Else

                    ' The key is matched as a whole comma-delimited entry in Trab_p_asis. A match
                    ' skips every write below, including the PGR1 and PERC sums.
                    If InStr(gPARAMS02.Trab_p_asis, "," & mTRA.Clave.Trim & ",") <> 0 Then
                        GoTo Siguiente_1
                    End If

                    ' Only DAUS and DIPE count here, so DIAST and DINCAP days do not cancel this
                    ' bonus, unlike the punctuality bonus.
                    If ausentismos >= 1 Then
                        .Total = 0
                    Else
                        nSalarioMinimo = GetSalarioMinimo_(mTRA, mPER)
                        If mTRA.TipoTrabajador.Trim = "SA" Or mTRA.TipoTrabajador.Trim = "SB" Then
                            ' For types SA and SB, the fixed amount PremioAsistenciaSc takes
                            ' precedence over the percentage PremioAsistenciaSp applied to 01 + 05
                            ' + 20.
                            If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc
                            ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                .Total = (mCON.Item("01").Total _
                                 + mCON.Item("05").Total + mCON.Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                            End If

                        Else '-----> TIPO DE TRABAJADOR
                            If gPARAMS02.PremioAsistenciaCc <> 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                .Total = (mCON.Item("01").Total _
                                 + mCON.Item("05").Total + mCON.Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                            End If
                        End If '-----> TIPO DE TRABAJADOR

                        If ((mTRA.TipoTrabajador.Trim = "SA" Or mTRA.TipoTrabajador.Trim = "SB") And gPARAMS02.PremioAsistenciaSc <> 0) _
                           Or (Not (mTRA.TipoTrabajador.Trim = "SA" Or mTRA.TipoTrabajador.Trim = "SB") And gPARAMS02.PremioAsistenciaCc <> 0) Then
                            ' Runs only when the fixed-amount branch for the worker's type was
                            ' used. For example, a fixed 40 with DNETO 15 gives 600.
                            .Total = .Total * mCON("DNETO").Total
                        End If
                    End If
                End If
            End With
            '=====================================

            'Sumatoria de las Percepciones (CONCEPTOS GLOBALES) 
            With mCON("PGR1")
                ' Each call adds 41 once to both accumulators.
                .Total += mCON("41").Total '
            End With

            With mCON("PERC")
                .Total += mCON("41").Total '
            End With

            'Determinando el Exento y el Gravado 
            mCON("41").Exento = 0
            mCON("41").Gravado = mCON("41").Total - mCON("41").Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
Siguiente_1:
    End Function

    ''' <summary>
    ''' Computes the savings fund, concept 42. The whole amount is treated as exempt: it is copied
    ''' to EX42 and added to EXEN, and nothing is added to PGR1. The formula amount is capped by a
    ''' limit derived from the value returned by GetSalarioMinimo_.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTRA As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim nClave As String
        Dim nSalarioMinimo As Double
        Dim nTipo As String

        Try
            mPER = mPERIODO
            mTRA = mTRABAJADOR
            mCON = mCONCEPTOS


            Dim nMaximo As Double
            Dim nDiasMes As Integer
            Dim nDiasBase As Double
            Dim pFondoAho As Double
            Dim nMontoSp As Double
            Dim nMontoApoyoSdc As Double
            Dim nMontosp12 As Double
            Dim nDias As Double

            nSalarioMinimo = GetSalarioMinimo_(mTRA, mPER)

            ' For example, a salario of 200 gives 200 * 30.4 * 10 * 0.13 = 7904, which is halved
            ' to 3952.
            nMaximo = (nSalarioMinimo * 30.4 * 10 * (0.130))
            nMaximo = nMaximo / 2

            nDiasMes = mPER.Dias
            ' nDias is the paid days (DVIG + DVAC + DICG) minus the worker's own incapacity and
            ' absence counts. It is used only to prorate the cap.
            nDiasBase = mCON.Item("DVIG").Total + mCON.Item("DVAC").Total + mCON.Item("DICG").Total
            nDias = mCON.Item("DVIG").Total + mCON.Item("DVAC").Total + mCON.Item("DICG").Total


            '******* SE QUITAN LOS DIAS DE INCAPACIDAD *******
            nDias = nDias - mTRABAJADOR.DiasIncapacidad
            nDias = nDias - mTRABAJADOR.DiasAusentismo

            'Asignando las Variable de la Deduccion Global
            With mCON("42")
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
                    ' A captured amount skips the formula but still goes through the EX42, EXEN
                    ' and exempt writes below.
                    nMontoSp = .Total
                Else
                    ' Unlike p_40 and p_41, these two lists are searched for the bare key without
                    ' surrounding commas, so any substring match excludes the worker.
                    If InStr(gPARAMS02.Trab_p_punt, mTRA.Clave.Trim) <> 0 Then
                        GoTo Siguiente_1
                    End If
                    If InStr(gPARAMS02.Trab_p_asis, mTRA.Clave.Trim) <> 0 Then
                        GoTo Siguiente_1
                    End If
                    ' Department and position exclusions use comma-wrapped matching. Any exclusion
                    ' jumps past every write, so 42, EX42 and EXEN keep their prior values.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRA.ClaveDepartamento.Trim & ",") <> 0 Then
                        GoTo Siguiente_1
                    End If
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRA.ClavePuesto.Trim & ",") <> 0 Then
                        GoTo Siguiente_1
                    End If

                    ' Only the first letter of the worker type matters here: any type starting
                    ' with "S" uses FondoAhorroSp.
                    If Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "S" Then
                        pFondoAho = gPARAMS02.FondoAhorroSp
                    Else
                        pFondoAho = gPARAMS02.FondoAhorroCp
                    End If

                    ' The test against the cap uses the narrow base 01 + 14 + 20.
                    nMontoSp = (mCON("01").Total + _
                          mCON("14").Total + _
                            mCON("20").Total) * pFondoAho
                    If nMontoSp > nMaximo Then
                        ' Over the cap, the cap is prorated by days. For example, 3952 / 15 period
                        ' days * 13 worked days = 3425.07.
                        nMontoSp = (nMaximo / mPER.Dias) * nDias
                    Else
                        ' Under the cap, the amount is recalculated on the wider base, which adds
                        ' 06, 06A, 06B, 02B, 02C, 02D and 04. The result can therefore exceed
                        ' nMaximo.
                        nMontoSp = (mCON("01").Total + _
                                 mCON("06").Total + _
                                 mCON("06A").Total + _
                                 mCON("06B").Total + _
                                 mCON("02B").Total + _
                                 mCON("02C").Total + _
                                 mCON("02D").Total + _
                                    mCON("04").Total + _
                                    mCON("14").Total + _
                                    mCON("20").Total) * pFondoAho
                    End If

                    'FONDO DE AHORRO POR PRIMA DOMINICAL
                    If mCON.Item("05").Total >= 0 Then
                        ' The Sunday premium (05) gets its own contribution. When that
                        ' contribution exceeds the cap, it becomes the cap per period day times
                        ' the number of Sunday days implied by 05 / SueldoDiario.
                        nMontoApoyoSdc = mCON.Item("05").Total * pFondoAho
                        If nMontoApoyoSdc > nMaximo Then
                            nMontoApoyoSdc = nMaximo / nDiasMes * (mCON.Item("05").Total / mTRA.SueldoDiario)
                        End If
                    End If

                    nMontoSp += nMontoApoyoSdc 'prima dominical
                    nMontoSp += nMontosp12

                End If

                ' This is reached by both the captured and the formula paths.
                .Total = nMontoSp
                ' EX42 is assigned rather than added to, so it always holds this call's amount.
                ' EXEN does accumulate it.
                mCON.Item("EX42").Total = nMontoSp

                With mCON("EXEN")
                    .Total += mCON("EX42").Total
                End With

                'Determinando el Exento y el Gravado 
                mCON("42").Exento = nMontoSp
                ' Exento equals Total, so Gravado is always 0 for 42.
                mCON("42").Gravado = mCON("42").Total - mCON("42").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
Siguiente_1:
    End Function

    ''' <summary>
    ''' Handles concept 42A, which is taken only from captures; when it is not captured, its Total
    ''' is left unchanged. The amount is fully exempt.
    ''' </summary>
    Public Function p_42A_INT_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTRA As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO

        Try

            mPER = mPERIODO
            mTRA = mTRABAJADOR
            mCON = mCONCEPTOS

            'Asignando las Variable de la Deduccion Global
            With mCON("42A")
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
            End With
            ' This assignment replaces whatever p_42_FONDO_AHORRO_ stored in EX42, while the EXEN
            ' sum already taken from that value stays as it was.
            mCON.Item("EX42").Total = mCON("42A").Total

            'Determinando el Exento y el Gravado 
            mCON("42A").Exento = mCON("42A").Total
            mCON("42A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_INT_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Settles the worker's part of the savings fund, concept 44. Without a capture, the amount
    ''' comes from the balance stored under code 54. If no such balance exists, Total keeps its
    ''' prior value.
    ''' </summary>
    Public Overridable Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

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

                'DETERMINACION DE EXCENTO / GRAVADO
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' EX44 is assigned here, while p_44A_LiquidacionFondoAhorroEmpresa adds to it.
                ' This function must therefore run before that one, or the company part would be
                ' overwritten.
                mCONCEPTOS("EX44").Total = .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Settles the company part, concept 44A, in the same way as concept 44, using the balance
    ''' stored under code 54A.
    ''' </summary>
    Public Overridable Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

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

                'DETERMINACION DE EXCENTO / GRAVADO
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' Adds to the EX44 value set by p_44_LiquidacionFondoAhorroTrabajador, so EX44
                ' ends up holding both exempt parts.
                mCONCEPTOS("EX44").Total += .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes grocery vouchers, concept 45. It works out an amount, rounds it to a whole unit,
    ''' and splits it into an exempt part up to a global cap and a taxable part. The exempt part
    ''' goes to EXEN and the taxable part to PGR1.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim nDias As Double
        Dim nFaltas As Double
        Dim nDiasMes As Double
        Dim nDiasBase As Double
        Dim nMonto As Double
        Dim nExento As Double
        Dim nTopeLy As Double
        Dim nTopeGa As Double
        Dim nTopeDespensaGlobal As Double
        Dim pPorcen As Double
        Dim nSalario As Double
        Dim pPorcenSp As Double
        Dim mPER As CLS_PERIODO
        Dim mTRA As CLS_TRABAJADORc

        Try

            mPER = mPERIODO
            mTRA = mTRABAJADOR

            mCON = mCONCEPTOS

            ' DPEND counts here, which the savings fund day count does not include. The worker's
            ' incapacity and absence counts are then subtracted.
            nDias = mCON.Item("DVIG").Total + mCON.Item("DVAC").Total + mCON.Item("DPEND").Total + mCON.Item("DICG").Total
            '******* SE QUITAN LOS DIAS DE INCAPACIDAD *******
            nDias = nDias - mTRABAJADOR.DiasIncapacidad
            nDias = nDias - mTRABAJADOR.DiasAusentismo

            ' Aplica_Uma "SI" selects UMA_Diario as the base; any other value selects
            ' SalarioMinimoDf. The cap is 15.2 times that base. For example, 100 gives 1520.
            nSalario = IIf(mTRA.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            nTopeDespensaGlobal = nSalario * 15.2

            'Asignando las Variables de la Deduccion Global
            With mCON("45")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        nMonto = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        nMonto = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        nMonto = .Cap3
                    Else
                        nMonto = 0
                    End If
                Else

                    'Deteminando el Tipo de Trabajador
                    If Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "S" Then
                        pPorcen = gPARAMS02.ValesDespensaSp
                    Else
                        pPorcen = gPARAMS02.ValesDespensaCp
                    End If

                    'Determinando el Calculo
                    nMonto = (mCON.Item("01").Total _
                              + mCON.Item("06").Total _
                              + mCON.Item("06A").Total _
                              + mCON.Item("06B").Total _
                              + mCON.Item("02B").Total _
                              + mCON.Item("02C").Total _
                              + mCON.Item("02D").Total _
                              + mCON.Item("04").Total _
                              + mCON.Item("05").Total _
                              + mCON.Item("14").Total _
                              + mCON.Item("20").Total) * pPorcen

                    'Determinando si supera el Tope Global
                    If nMonto > nTopeDespensaGlobal Then
                        ' Over the cap, the cap is prorated by days. For example, 1520 / 15 * 14 =
                        ' 1418.67.
                        nMonto = (nTopeDespensaGlobal / mPER.Dias) * nDias
                    Else
                        ' Under the cap, this recomputes the same sum and percentage as above,
                        ' giving the same value.
                        nMonto = (mCON.Item("01").Total _
                              + mCON.Item("06").Total _
                              + mCON.Item("06A").Total _
                              + mCON.Item("06B").Total _
                              + mCON.Item("02B").Total _
                              + mCON.Item("02C").Total _
                              + mCON.Item("02D").Total _
                              + mCON.Item("04").Total _
                              + mCON.Item("05").Total _
                              + mCON.Item("14").Total _
                              + mCON.Item("20").Total) * pPorcen
                    End If

                End If

                ' Rounds half down. The fractional part must be strictly above 0.5 to round up, so
                ' 123.51 becomes 124 while 123.5 becomes 123. Negative amounts are truncated
                ' toward zero. Captured amounts are rounded as well.
                If (nMonto - Decimal.Truncate(nMonto)) > 0.5 Then
                    nMonto = Decimal.Truncate(nMonto) + 1
                Else
                    nMonto = Decimal.Truncate(nMonto)
                End If

                .Total = nMonto
                ' EX49 and the split are reset on every call, so a zero or negative total leaves
                ' EX49, Exento and Gravado at 0 and adds nothing to EXEN or PGR1.
                mCON.Item("EX49").Total = 0

                mCON.Item("45").Exento = 0
                mCON.Item("45").Gravado = 0

                If mCON.Item("45").Total > 0 Then
                    'Determinando el Monto Exento
                    nExento = IIf(mCON.Item("45").Total <= nTopeDespensaGlobal, mCON.Item("45").Total, nTopeDespensaGlobal)
                    mCON.Item("EX49").Total = nExento
                    mCON.Item("EXEN").Total += mCON.Item("EX49").Total
                    mCON.Item("PGR1").Total += (mCON.Item("45").Total - mCON.Item("EX49").Total)


                    'Determinando el Exento y el Gravado 
                    mCON.Item("45").Exento = nExento
                    mCON.Item("45").Gravado = mCON.Item("45").Total - mCON.Item("45").Exento
                End If
            End With
        Catch ex As Exception
            ' The error message includes the worker key so that a failing worker can be identified
            ' during a batch run.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles concept 46, which is taken only from captures; when it is not captured, its Total is
    ''' left as it was. The whole amount is taxable, and no accumulator is updated.
    ''' </summary>
    Public Overridable Function p_46_Ajuste_Neto_Ant(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("46")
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

                End If

                'DETERMINACION DE EXCENTO / GRAVADO
                .Exento = 0
                .Gravado = .Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_Ajuste_Neto_Ant : " & ex.Message)
        End Try
    End Function

    'para corregir ajustes de finiquitos
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Handles concept 50. Unlike the other handlers, it does not check Capturado and uses the
        ' first nonzero capture. If all three are zero, Total keeps its prior value, and that
        ' value is still added to PGR1.
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim nMonto As Double
        Dim nTopeDespensaGlobal As Double
        Dim pPorcen As Double
        Dim nDiasMes As Integer
        Dim nDias As Double

        Try

            mCON = mCONCEPTOS


            With mCONCEPTOS("50")
                If mCON.Item("50").Cap1 <> 0 Then
                    .Total = mCON.Item("50").Cap1

                ElseIf mCON.Item("50").Cap2 <> 0 Then
                    .Total = mCON.Item("50").Cap2

                ElseIf mCON.Item("50").Cap3 <> 0 Then
                    .Total = mCON.Item("50").Cap3
                End If

                'Sumatoria de las Percepciones (CONCEPTOS GLOBALES) 
                With mCON("PGR1")
                    .Total += mCON("50").Total '
                End With

                'Determinando el Exento y el Gravado 
                mCON("50").Exento = 0
                ' Exento is 0, so all of 50 is taxable.
                mCON("50").Gravado = mCON("50").Total - mCON("50").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Handles concept PSGR, which is taken only from captures. The whole amount is taxable, and no
    ''' accumulator is updated, so other code has to include it in the totals if needed.
    ''' </summary>
    Public Function p_PSGR_PrevisionSocialGravable(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("PSGR")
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


                'DETERMINACION DE EXCENTO / GRAVADO
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_PSGR_PrevisionSocialGravable : " & ex.Message)
        End Try

    End Function

#End Region
End Class
