' Computes individual payroll perception concepts for one worker and period by reading and writing
' entries of the shared concept collection, looked up by code key. Almost every method first
' resolves the concept's Total from the captured values Cap1, Cap2 and Cap3, taken in that order
' of priority, and otherwise derives it from salary, day counters, balances or other concepts.
' Most then split Total into Exento and Gravado, and several add into accumulator entries (PGR1,
' PGR2, PGR3, EXEN) with +=, so the caller must reset those and call each method once per run.
' p_42_FondoAhorro reads concept 14 and the day counters; p_44Z_LIQFAEMPTRAB_ consumes 44, 44A and
' 28, so it must run after the methods that fill them. Exceptions are shown in a MessageBox and
' not rethrown, which can leave a concept half updated.
Imports System.Windows.Forms

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

#Region "FORMULAS"

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2, Cap3 without looking at Capturado; if all three
    ''' are zero, Total keeps whatever value it already had. Nothing is exempt, so the full Total
    ''' goes to PGR1 and to Gravado. Example: Cap1 = 0, Cap2 = 500 gives Total 500, PGR1 + 500,
    ''' Gravado 500.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_CONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_CONCEPTOS = mCONCEPTOS
            'Funcion que calcula OTRAS PERCEPCIONES
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0.0# Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0.0# Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0.0# Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                ' PGR1 is accumulated, not assigned, so a second call in the same run adds this
                ' concept twice.
                With mCONCEPTOS.Item("PGR1")
                    .Total += mCONCEPTOS.Item("29").Total
                End With
                .Item("29").Exento = 0.0#
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class may replace this rule. Cap1 is read as a number of days and
    ''' multiplied by SueldoDiario, both when captured and when not; only a captured Cap2 is taken
    ''' as a direct amount. The exempt ceiling is 30 times GetSalarioMinimo_, less what EX30 already
    ''' accumulated this year, and only the excess over it goes to PGR2 and Gravado.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mSalarioMinimo As Double

        Try
            'Funcion que calcula Aguinaldo
            '1. Resolver el aguinaldo
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0.0# Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0.0# Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0.0#
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Worked example: a value of 200 gives 6000; with 1000 already in the annual EX30
                ' the ceiling is 5000. A Total of 7000 then yields EX30 5000, PGR2 + 2000, Exento
                ' 5000, Gravado 2000.
                mSalarioMinimo = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
                ' --- Se le resta las percepciones exentas y gravadas la ejercicio anterior
                mSalarioMinimo -= mANUALES.Item("EX30").AcumuladoAnual
                ' Floors the ceiling at zero, so when earlier exemptions already exceed it nothing
                ' more is exempt, instead of a negative exemption raising Gravado above Total.
                mSalarioMinimo = IIf(mSalarioMinimo < 0, 0, mSalarioMinimo)
                If .Item("30").Total > mSalarioMinimo Then
                    .Item("EX30").Total = mSalarioMinimo
                    '--- Participaciones
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    '--- Acepta el salario mínimo como exencion
                    .Item("30").Exento = mSalarioMinimo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Whole amount fits under the ceiling: it is all exempt, and the PGR2 addition
                    ' below adds zero.
                    .Item("EX30").Total = .Item("30").Total
                    '--- al ser exento el aguinaldo  no pasa por participaciones (PGR2)
                    '--- Participaciones
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    '--- Acepta el salario mínimo como exencion
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total is the first nonzero Cap, else zero; when not captured, Total is left
    ''' as it was. The exempt ceiling is 15 times GetSalarioMinimo_. Unlike the aguinaldo, nothing
    ''' already exempted earlier in the year is subtracted. Only the excess goes to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                                ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Dim mCOL_CONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO00 As ESPIRIT.CLS_PERIODO
        Dim mTRABAJADOR00 As CLS_TRABAJADORc
        Dim mSalarioMinimo As Double
        Try
            mTRABAJADOR00 = mTRABAJADOR
            mPERIODO00 = mPERIODO
            mCOL_CONCEPTOS = mCONCEPTOS
            With mCOL_CONCEPTOS
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0.0# Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0.0# Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0.0# Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0.0#
                    End If
                End If
                ' Example: a value of 200 gives 3000. A Total of 5000 then yields EX31 3000, PGR3
                ' + 2000, Exento 3000, Gravado 2000. A Total of 2500 is all exempt.
                mSalarioMinimo = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR00, mPERIODO00) * 15)
                If .Item("31").Total > mSalarioMinimo Then
                    .Item("EX31").Total = mSalarioMinimo
                    '// Participaciones
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    '// PTU es exento hasta 15 Meses de Salario Minimo
                    .Item("31").Exento = mSalarioMinimo
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    '// Participaciones (Nota PERT01 se le suma CUADRO A la Fuente (PGR3)
                    '// ASIMILABLES A SALARIOS, para el ISPT
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    '// PTU es exento hasta 15 Meses de Salario Minimo
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap3 is used as the amount; otherwise Total is Cap1 times Cap2 (3 × 150 = 450),
    ''' which is zero if either factor is zero. When not captured, Total is left unchanged. Nothing
    ''' is exempt, and the whole Total is added to PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                              ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0.0# Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                '---[PGR2= PARTICIP. DE UTILIDADES CON ISPT
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0.0#
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Total is Cap1, else Cap2, else zero; Cap3 is ignored. When not captured,
    ''' Total keeps its prior value. The full amount is taxable and is accumulated into PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                              ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Try
            'Funcion que calcula GRATIFICACIONES POR RETIRO
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0.0# Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0.0# Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0.0#
                    End If
                End If
                'CALCULAR PARTE EXENTA (NO ES EXENTO NADA)
                With .Item("PGR2")
                    '--- Participaciones
                    .Total += mCONCEPTOS.Item("32B").Total
                End With
                mCONCEPTOS.Item("32B").Exento = 0.0#
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Total is the first nonzero Cap, else zero. When not captured, only a worker
    ''' whose trimmed ClaveSucursal is "003" and whose trimmed ClavePuesto is "005" gets Total =
    ''' Cap1; any other worker keeps the prior Total. The result is fully taxable and feeds no
    ''' accumulator.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                               ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mConcepExac As ESPIRIT.CLS_CONCEPTO
        Dim mSalarioMinimoDf As Double
        Dim Nreal As Double

        Try
            mSalarioMinimoDf = gPARAMS02.SalarioMinimoDf

            With mCONCEPTOS
                mConcepExac = mCONCEPTOS.Item("40")
                If mConcepExac.Capturado Then
                    If mConcepExac.Cap1 <> 0.0# Then
                        mConcepExac.Total = mConcepExac.Cap1
                    ElseIf mConcepExac.Cap2 <> 0.0# Then
                        mConcepExac.Total = mConcepExac.Cap2
                    ElseIf mConcepExac.Cap3 <> 0.0# Then
                        mConcepExac.Total = mConcepExac.Cap3
                    Else
                        mConcepExac.Total = 0.0#
                    End If
                Else
                    ' And evaluates both comparisons, so a worker without either key raises an
                    ' exception here, which the Catch below reports.
                    If (mTRABAJADOR.ClaveSucursal.Trim = "003") And (mTRABAJADOR.ClavePuesto.Trim = "005") Then
                        'MODIFICO DIRECTRIZ RRHH
                        mConcepExac.Total = mConcepExac.Cap1
                    End If
                End If
                ' Recomputed on every call from the resolved Total, so Gravado always equals Total
                ' for this concept.
                mConcepExac.Exento = 0.0#
                mConcepExac.Gravado = mConcepExac.Total - mConcepExac.Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same resolution as the punctuality premium, applied to concept 41: captured Caps in order,
    ''' or Cap1 only for the trimmed "003"/"005" sucursal/puesto pair, otherwise the prior Total.
    ''' The result is fully taxable.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                               ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mConcepExac As ESPIRIT.CLS_CONCEPTO
        Dim mSalarioMinimoDf As Double
        Dim Nreal As Double

        Try
            mSalarioMinimoDf = gPARAMS02.SalarioMinimoDf

            With mCONCEPTOS
                mConcepExac = mCONCEPTOS.Item("41")
                If mConcepExac.Capturado Then
                    If mConcepExac.Cap1 <> 0.0# Then
                        mConcepExac.Total = mConcepExac.Cap1
                    ElseIf mConcepExac.Cap2 <> 0.0# Then
                        mConcepExac.Total = mConcepExac.Cap2
                    ElseIf mConcepExac.Cap3 <> 0.0# Then
                        mConcepExac.Total = mConcepExac.Cap3
                    Else
                        mConcepExac.Total = 0.0#
                    End If
                Else
                    If (mTRABAJADOR.ClaveSucursal.Trim = "003") And (mTRABAJADOR.ClavePuesto.Trim = "005") Then
                        'MODIFICO DIRECTRIZ RRHH
                        mConcepExac.Total = mConcepExac.Cap1
                    End If
                End If
                mConcepExac.Exento = 0.0#
                mConcepExac.Gravado = mConcepExac.Total - mConcepExac.Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The contribution is capped at half of GetSalarioMinimo_ × 30.4166 × 10 × 0.13 and is fully
    ''' exempt: Total, EX42 and Exento end equal, Gravado ends zero, and the amount is added to
    ''' EXEN. With MOD_CALCULO = "F", a concept not flagged IsFiniquito is zeroed and uncaptured.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                              ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)


        Dim mMONTO_MENSUAL As Double = 0
        Dim mAUSENCIAS As Double = 0
        Dim mCOL_CONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mAux As String
        Dim mDIAS As Double
        Dim mDias_Mes As Integer
        Dim Total As Double
        Dim mSalarioMinimo As Double
        Dim RetFonAhr As Double
        Dim mTOPE As Double
        Dim mPERIODO00 As ESPIRIT.CLS_PERIODO
        Dim SActu As String
        Dim mTRABAJADOR00 As CLS_TRABAJADORc
        Try

            'Funcion que calcula el Fondo de Ahora
            '1. Resolver el fondo de ahorro
            mPERIODO00 = mPERIODO
            mTRABAJADOR00 = mTRABAJADOR
            mCOL_CONCEPTOS = mCONCEPTOS
            mSalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR00, mPERIODO00)
            ' Example: a value of 200 gives 200 × 30.4166 × 10 × 0.13 = 7908.316, halved below to
            ' 3954.158.
            mTOPE = mSalarioMinimo * 30.4166 * 10 * 0.13
            mTOPE = mTOPE / 2
            mDias_Mes = mPERIODO00.Dias
            With mCONCEPTOS
                ' A captured Cap1 is taken as the amount; a zero Cap1 makes the contribution zero,
                ' and Cap2/Cap3 are not consulted.
                If (mCONCEPTOS.Item("42").Capturado) Then
                    If .Item("42").Cap1 <> 0.0# Then
                        .Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        Total = .Item("42").Total
                    Else
                        Total = 0.0#
                        .Item("42").Total = Total
                    End If
                    ' Settlement mode for a concept not flagged as a settlement item: clears all
                    ' captures, the total and the Capturado flag, so the next run recomputes it
                    ' from days.
                    If (MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False) Then
                        Total = 0.0#
                        .Item("42").Cap1 = Total
                        .Item("42").Cap2 = Total
                        .Item("42").Cap3 = Total
                        .Item("42").Total = Total
                        .Item("42").Capturado = False
                    End If
                    '---[INICIA CALCULO DEL FA TODOS LOS TIPOS 
                    .Item("42").Exento = Total
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                Else
                    mDIAS = mCOL_CONCEPTOS.Item("DVIG").Total + mCOL_CONCEPTOS.Item("DVAC").Total + mCOL_CONCEPTOS.Item("SEPD").Total

                    ' Despite the name, this sums day counters (vacation, DIASC, DPEND, DDESC,
                    ' SEPD), not money.
                    mMONTO_MENSUAL = mCOL_CONCEPTOS.Item("DVAC").Total + mCOL_CONCEPTOS.Item("DIASC").Total + mCOL_CONCEPTOS.Item("DPEND").Total + mCOL_CONCEPTOS.Item("DDESC").Total + mCOL_CONCEPTOS.Item("SEPD").Total
                    mAUSENCIAS = mCOL_CONCEPTOS.Item("DAUS").Total

                    ' Example: DNOM 15, extra days 1, DAUS 2 gives 14 days. With SueldoDiario 300,
                    ' concept 14 at 0 and a rate of 0.13, Total is 4200 × 0.13 = 546, below the
                    ' cap.
                    mDIAS = mCOL_CONCEPTOS.Item("DNOM").Total + mMONTO_MENSUAL - mAUSENCIAS

                    ' Absences larger than the worked days would give a negative contribution, so
                    ' the day count is floored at zero.
                    If mDIAS <= 0.0# Then
                        mDIAS = 0.0#
                    End If

                    ' Only the first character of the trimmed worker type chooses the rate: "S"
                    ' uses FondoAhorroSp, anything else FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        RetFonAhr = gPARAMS02.FondoAhorroSp
                    Else
                        RetFonAhr = gPARAMS02.FondoAhorroCp
                    End If

                    ' Concept 14 must already hold its Total for this period, because its amount
                    ' is added to the wage base before the rate is applied.
                    Total = ((mTRABAJADOR00.SueldoDiario * mDIAS) + mCOL_CONCEPTOS.Item("14").Total) * RetFonAhr

                    ' Cap1 stores the computed day count, so after this call it holds days, not a
                    ' captured amount.
                    mCOL_CONCEPTOS.Item("42").Cap1 = mDIAS
                    mCOL_CONCEPTOS.Item("42").Total = Total

                    If (MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False) Then
                        Total = 0.0#
                        .Item("42").Cap1 = Total
                        .Item("42").Cap2 = Total
                        .Item("42").Cap3 = Total
                        .Item("42").Total = Total
                        .Item("42").Capturado = False
                    End If

                End If

                ' Applies to both paths, so even a captured amount is cut down to the cap.
                If Total > mTOPE Then
                    Total = mTOPE
                End If

                .Item("42").Total = Total
                .Item("EX42").Total = Total

                ' EXEN is accumulated, so repeated calls in one run add the exempt amount again.
                .Item("EXEN").Total += .Item("EX42").Total
                .Item("42").Exento = Total


                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When captured, Total is the first nonzero Cap, else zero; otherwise Total keeps its prior
    ''' value. Both Exento and Gravado are forced to zero whatever the Total, so this interest is
    ''' not split into exempt and taxable parts.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                          ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mCONCEPTO As ESPIRIT.CLS_CONCEPTO

        Try

            With mCONCEPTOS
                mCONCEPTO = mCONCEPTOS.Item("42A")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0.0#
                    End If
                End If
                'CALCULAR PARTE EXENTA
                mCONCEPTO.Exento = 0.0#
                'CALCULAR PARTE GRAVADA
                mCONCEPTO.Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is the first nonzero Cap without a Capturado check, and is left unchanged if all are
    ''' zero. It is accumulated in PGR1 and is fully taxable. p_43_LiquidacionFondoAhorroTrabajador
    ''' also writes concept 43, so whichever of the two runs later sets its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                       ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Try
            'Funcion que calcula Otras percepciones
            '1. Resolver otras percepciones
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0.0# Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0.0# Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0.0# Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                '--- Sumar al concepto de Participaciones PGR1
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("43").Total
                End With
                'CALCULAR PARTE EXENTA
                .Item("43").Exento = 0.0#
                'CALCULAR PARTE GRAVADA
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, Total is the first nonzero Cap, else zero. Otherwise it is the Saldo of the
    ''' "54" entry in the balance collection. If that entry is Nothing, Total keeps its prior value.
    ''' The refund is neither exempt nor taxed here: both parts are zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                            ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'VARIABLES LOCALES
        Dim mANU As ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTO As ESPIRIT.CLS_CONCEPTO

        Try
            mANU = mANUALES
            mCONCEPTO = mCONCEPTOS.Item("44")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0#
                End If
            ElseIf Not mSALDOS.Item("54") Is Nothing Then
                mCONCEPTO.Total = mSALDOS.Item("54").Saldo
            End If

            mCONCEPTO.Exento = 0.0#
            mCONCEPTO.Gravado = 0.0#


        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employer-side counterpart of the worker refund. The captured Caps take priority, else it
    ''' uses the Saldo of balance "54A" when that entry exists. Exento and Gravado are both zero.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                         ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'VARIABLES LOCALES
        Dim mANU As ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTO As ESPIRIT.CLS_CONCEPTO

        Try
            mANU = mANUALES
            mCONCEPTO = mCONCEPTOS.Item("44A")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0#
                End If
            ElseIf Not mSALDOS.Item("54A") Is Nothing Then
                mCONCEPTO.Total = mSALDOS.Item("54A").Saldo
            End If

            mCONCEPTO.Exento = 0.0#
            mCONCEPTO.Gravado = 0.0#


        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total is the first nonzero Cap, else zero. When not captured, it is the
    ''' annual accumulated amount of concept 54 minus half of concept 71's Total. Exento and Gravado
    ''' are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As ESPIRIT.CLS_CONCEPTO

        Try


            mCONCEPTO = mCONCEPTOS.Item("43")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0#
                End If
            Else
                ' Example: 54 accumulated 12000 and 71 Total 2000 gives 12000 − 1000 = 11000.
                ' Concept 71 must be computed before this call.
                mCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirror of the worker liquidation for concept 43A: the captured Caps take priority, and only
    ''' the Total is set.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As ESPIRIT.CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("43A")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0#
                End If
            Else
                ' This uses the same formula as the worker side, based on the employer-side
                ' item 54A.
                mCONCEPTO.Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total is the first nonzero Cap, or the prior Total if all are zero. Otherwise
    ''' it is the sum of the Totals of 44, 44A and 28. In both cases those three are then zeroed, so
    ''' their amounts are moved into 44Z rather than counted twice. This must run after 44, 44A and
    ''' 28 are resolved.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As ESPIRIT.CLS_PERIODO, _
                            ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Dim mCONC As ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS
            If mCONCEPTOS.Item("44Z").Capturado Then
                If mCONCEPTOS.Item("44Z").Cap1 <> 0.0# Then
                    mCONCEPTOS.Item("44Z").Total = mCONCEPTOS.Item("44Z").Cap1
                ElseIf mCONCEPTOS.Item("44Z").Cap2 <> 0.0# Then
                    mCONCEPTOS.Item("44Z").Total = mCONCEPTOS.Item("44Z").Cap2
                ElseIf mCONCEPTOS.Item("44Z").Cap3 <> 0.0# Then
                    mCONCEPTOS.Item("44Z").Total = mCONCEPTOS.Item("44Z").Cap3
                End If
            Else
                ' Example: 44 = 5000, 44A = 5000 and 28 = 300 gives 10300. A second uncaptured
                ' call would find the three sources already zeroed and give 0.
                mCONCEPTOS.Item("44Z").Total = mCONCEPTOS.Item("44").Total + mCONCEPTOS.Item("44A").Total + mCONCEPTOS.Item("28").Total
            End If

            ' Zeroed even when 44Z was captured, so captured amounts in these three concepts are
            ' discarded at this point.
            mCONCEPTOS.Item("44").Total = 0.0#
            mCONCEPTOS.Item("44A").Total = 0.0#
            mCONCEPTOS.Item("28").Total = 0.0#

            'CALCULAR PARTE EXENTA
            mCONCEPTOS.Item("44Z").Exento = 0.0#
            'CALCULAR PARTE GRAVADA
            mCONCEPTOS.Item("44Z").Gravado = 0.0#
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function


#End Region
End Class
