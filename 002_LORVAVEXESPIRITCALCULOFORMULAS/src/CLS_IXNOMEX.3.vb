' Computes single payroll concepts for one worker and period. Each method reads the captured
' inputs (Cap1, Cap2, Cap3, Capturado) and day counts from the shared concept collection, keyed by
' concept code, and writes back Total, Exento and Gravado. Most methods also add their total, or
' only the taxed excess, into accumulator concepts such as PGR1, EXEN, EX10 and EX19. Those use
' +=, so calling a method twice in one calculation counts it twice. Exemption ceilings come from
' GetSalarioMinimo_ multiplied by day counts or factors. Order matters: 10C reads the exempt parts
' of 10, 17 and 18, and 13, 19, 20 and 20A read day concepts such as DVIG, DAUS, DVAC, DNOM and
' DPEND.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CONCEPTOS.CLS_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES

Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO



#Region "Conceptos"
#Region "Gavados"
    ''' <summary>
    ''' Pays Cap1 units at twice a seventh of the daily wage: Cap1 = 3 with SueldoDiario = 700 gives
    ''' 3 × 100 × 2 = 600. Only the exempt part is added to EX10 and EXEN, and nothing goes to PGR1.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mTRABAJADOR

                If mCP("10C").Capturado Then

                    mCP("10C").Total = mCP("10C").Cap1 * (.SueldoDiario / 7) * 2
                    mCP("10C").Exento = 0
                    mCP("10C").Gravado = 0

                    ' Five minimum wages is the ceiling on the exempt portion.
                    Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim mSMGZ5 As Double = mSalarioMinimo * 5
                    Dim mSumaExentos As Double

                    If mCP("10C").Total <> 0 Then
                        ' A daily wage at or below the minimum makes the whole amount exempt.
                        If .SueldoDiario <= mSalarioMinimo Then
                            mCP("10C").Exento = mCP("10C").Total
                            mCP("10C").Gravado = 0

                        Else
                            ' Half the total is exempt up to the ceiling. With a minimum of 200
                            ' the ceiling is 1000, so a 600 total gives 300 exempt and 300 taxed.
                            ' A 2400 total gives 1000 exempt and 1400 taxed.
                            If mCP("10C").Total / 2 <= mSMGZ5 Then
                                mCP("10C").Exento = mCP("10C").Total / 2
                                mCP("10C").Gravado = mCP("10C").Total / 2

                            Else
                                mCP("10C").Exento = mSMGZ5
                                mCP("10C").Gravado = mCP("10C").Total - mSMGZ5
                            End If


                            ' If the exempt parts of 10, 17 and 18 already exceed the ceiling, 10C
                            ' loses its exemption entirely. Those values are read as they stand,
                            ' so 17 and 18 count only if they were calculated first. This check
                            ' applies only above the minimum wage.
                            mSumaExentos = mCP("10").Exento + mCP("17").Exento + mCP("18").Exento
                            If mSumaExentos > mSMGZ5 Then
                                mCP("10C").Exento = 0
                                mCP("10C").Gravado = mCP("10C").Total
                            End If
                        End If

                        ' Runs for any non-zero total, including the fully exempt low-wage case.
                        mCP("EX10").Total += mCP("10C").Exento
                        mCP("EXEN").Total += mCP("10C").Exento
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the total; otherwise the existing Total is kept. The whole amount is
    ''' added to PGR1 and fully taxed.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCP("12").Capturado Then
                    mCP("12").Total = mCP("12").Cap1
                End If

                mCP("PGR1").Total += mCP("12").Total

                mCP("12").Exento = 0
                mCP("12").Gravado = mCP("12").Total - mCP("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Compesacion Ejecutiva
    ''' </summary>

    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Td1 As Double = 0
        Dim Td2 As Double = 0
        Dim T_DURACION As Double
        Dim T_AUSENCIA As Double

        Dim T_F As Double
        Dim T_L As Double
        Dim T_M As Double

        ' v_13 means the amount must be computed from days rather than taken from the capture. It
        ' is set when nothing was captured, or when the capture has Cap1 = 0 and Cap3 = 1.
        Dim v_13 As Boolean = False

        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mSMDF As Double = gPARAMS02.SalarioMinimoDf
            Dim mDIAS As Integer = mPER.Dias
            T_F = 0
            ' Total starts at 0, so an early exit or an unlisted company leaves concept 13 unpaid
            ' in this call.
            mCP("13").Total = T_F

            ' Only the company keys listed here get this concept; for any other company, Exento
            ' and Gravado are also left untouched.
            If mTRA.ClaveCompania.Trim = "001" Or _
                mTRA.ClaveCompania.Trim = "002" Or _
                mTRA.ClaveCompania.Trim = "003" Or _
                mTRA.ClaveCompania.Trim = "004" Or _
                mTRA.ClaveCompania.Trim = "005" Then
                '*************COMPENSACION EJECUTIVA*********************
                If mCONCEPTOS("13").Capturado Then
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        T_F = mCONCEPTOS("13").Total
                    Else
                        If mCONCEPTOS("13").Cap3 = 1 Then
                            v_13 = True
                        Else
                            T_F = 0
                            mCONCEPTOS("13").Total = T_F
                        End If
                    End If
                Else
                    v_13 = True
                End If

                If v_13 Then

                    ' Finds the worker's row in the extra-data table, doubling quotes in the key
                    ' so the filter expression stays valid. No row means no payment.
                    Dim mHEs As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRA.Clave.Trim, "'", "''") & "'")
                    Dim v_PAGA As Boolean = False


                    If mHEs.Length > 0 Then
                        ' A null COMP_EJECUTIVA counts as false.
                        v_PAGA = IIf(Not IsDBNull(mHEs(0)("COMP_EJECUTIVA")), mHEs(0)("COMP_EJECUTIVA"), False)
                    End If

                    If v_PAGA Then

                        ' Applies the department and position exclusions. Spaces are stripped and
                        ' the list is wrapped in commas, so a key matches only as a whole item:
                        ' ",A1,B2," contains ",B2," but not ",B,". Exiting here also skips the
                        ' Exento and Gravado assignments below.
                        If mTRA.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRA.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If mTRA.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRA.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        T_DURACION = mCP("DVIG").Total + mCP("DVAC").Total + mCP("SEPD").Total
                        Td1 = mCP("DVAC").Total + mCP("DIASC").Total + mCP("DPEND").Total
                        T_AUSENCIA = mCP("DAUS").Total

                        ' The duration that counts is DVIG + DVAC + DIASC + DPEND − DAUS, plus
                        ' DIASO, floored at zero. It replaces the value computed on the line
                        ' above.
                        T_DURACION = mCP("DVIG").Total() + Td1 - T_AUSENCIA
                        T_DURACION += mCP("DIASO").Total
                        If T_DURACION <= 0 Then T_DURACION = 0
                        'El factor es 13%, pero hay otro calculo.
                        T_L = 0.13
                        ' The ceiling simplifies to SalarioMinimoDf × 1.3 × days. With
                        ' SalarioMinimoDf = 200, 15 days and SueldoDiario = 3000, T_M = 3900 and
                        ' T_F = 5850, so 3900 is paid.
                        T_M = mSMDF * 10 * 30 * 0.13 / 30 * T_DURACION
                        T_F = mTRA.SueldoDiario * 0.13 * T_DURACION
                        If T_F > T_M Then
                            T_F = T_M
                        End If

                        ' Cap2 keeps a copy of the computed amount alongside Total.
                        mCP("13").Cap2 = T_F
                        mCP("13").Total = T_F
                    End If
                End If

                ' Runs after both the captured and the computed paths. Gravado takes T_F, and
                ' nothing is added to PGR1.
                mCP("13").Exento = 0
                mCP("13").Gravado = T_F

            End If
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Handles 13A the same way as concept 12.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCP("13A").Capturado Then
                    mCP("13A").Total = mCP("13A").Cap1
                End If

                mCP("PGR1").Total += mCP("13A").Total

                mCP("13A").Exento = 0
                mCP("13A").Gravado = mCP("13A").Total - mCP("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike its neighbours, this checks Cap1 &lt;&gt; 0 instead of Capturado. A non-zero Cap1
    ''' replaces Total, otherwise Total is kept, and all of it is added to PGR1 as taxed.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCP("14").Cap1 <> 0 Then
                    mCP("14").Total = mCP("14").Cap1
                End If

                mCP("PGR1").Total += mCP("14").Total

                mCP("14").Exento = 0
                mCP("14").Gravado = mCP("14").Total - mCP("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Either branch yields Cap1 × SueldoDiario × 2, then Cap2 is added as an extra amount. For
    ''' example, 2 shifts at 400 a day with Cap2 = 50 give 1650, all taxed and added to PGR1.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Turnos Dobles = Cantidad * (Sueldo Diario * 2)
            Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCP("15").Capturado = True Then

                If mCP("15").Cap1 <> 0 Then
                    mCP("15").Total = mCP("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mCP("15").Total = 0
                End If

            Else
                mCP("15").Total = mCP("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            mCP("15").Total += mCP("15").Cap2

            mCP("PGR1").Total += mCP("15").Total

            mCP("15").Exento = 0
            mCP("15").Gravado = mCP("15").Total - mCP("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 counts days at the daily wage; otherwise Cap2 is the amount, and an
    ''' uncaptured concept keeps its Total. The amount is wholly exempt and, unlike most concepts
    ''' here, is not added to PGR1.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCP("16").Capturado = True Then
                If mCP("16").Cap1 <> 0 Then
                    mCP("16").Total = mCP("16").Cap1 * mTRA.SueldoDiario
                Else
                    mCP("16").Total = mCP("16").Cap2
                End If
            End If

            mCP("16").Exento = mCP("16").Total
            mCP("16").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like 13A, but Cap2 is added whether or not the concept was captured. A captured Cap1 =
    ''' 500 with Cap2 = 100 gives 600, all taxed and added to PGR1.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCP("16A").Capturado Then
                    mCP("16A").Total = mCP("16A").Cap1
                End If
                mCP("16A").Total += mCP("16A").Cap2
                mCP("PGR1").Total += mCP("16A").Total

                mCP("16A").Exento = 0
                mCP("16A").Gravado = mCP("16A").Total - mCP("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same handling as 16A, applied to 16B.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCP("16B").Capturado Then
                    mCP("16B").Total = mCP("16B").Cap1
                End If
                mCP("16B").Total += mCP("16B").Cap2
                mCP("PGR1").Total += mCP("16B").Total

                mCP("16B").Exento = 0
                mCP("16B").Gravado = mCP("16B").Total - mCP("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same handling as 16A, applied to 17B.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCP("17B").Capturado Then
                    mCP("17B").Total = mCP("17B").Cap1
                End If
                mCP("17B").Total += mCP("17B").Cap2
                mCP("PGR1").Total += mCP("17B").Total

                mCP("17B").Exento = 0
                mCP("17B").Gravado = mCP("17B").Total - mCP("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 days at double the daily wage plus Cap2. All of it goes to PGR1 before the
    ''' exempt split.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRA, mPER)

            mCTS("17").Total = mCTS("17").Cap1 * mTRA.SueldoDiario * 2 + mCTS("17").Cap2
            mCTS("PGR1").Total += mCTS("17").Total

            mCTS("17").Exento = 0

            ' Half the total is exempt, capped at 5 minimum wages for fewer than 2 days and at 10
            ' from 2 days on. With a minimum of 200 and SueldoDiario 600, 1 day gives 1200 with
            ' 600 exempt. 3 days give 3600, and half of that, 1800, is under the 2000 cap, so 1800
            ' is exempt.
            If mCTS("17").Cap1 < 2 Then
                If mCTS("17").Total / 2 > (mSalarioMinimo * 5) Then
                    mCTS("17").Exento = mSalarioMinimo * 5
                Else
                    mCTS("17").Exento = mCTS("17").Total / 2
                End If
            Else
                If mCTS("17").Total / 2 > (mSalarioMinimo * 10) Then
                    mCTS("17").Exento = mSalarioMinimo * 10
                Else
                    mCTS("17").Exento = mCTS("17").Total / 2
                End If
            End If

            ' EX17 is assigned rather than added to, so it holds only this concept's exempt
            ' amount.
            mCTS("EX17").Total = mCTS("17").Exento
            mCTS("17").Gravado = mCTS("17").Total - mCTS("17").Exento


        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same rules as concept 17 and writes the exempt amount to EX18; 10C reads this
    ''' Exento if it runs afterwards.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRA, mPER)


            mCTS("18").Total = mCTS("18").Cap1 * mTRA.SueldoDiario * 2 + mCTS("18").Cap2
            mCTS("PGR1").Total += mCTS("18").Total

            mCTS("18").Exento = 0

            If mCTS("18").Cap1 < 2 Then
                If mCTS("18").Total / 2 > (mSalarioMinimo * 5) Then
                    mCTS("18").Exento = mSalarioMinimo * 5
                Else
                    mCTS("18").Exento = mCTS("18").Total / 2
                End If
            Else
                If mCTS("18").Total / 2 > (mSalarioMinimo * 10) Then
                    mCTS("18").Exento = mSalarioMinimo * 10
                Else
                    mCTS("18").Exento = mCTS("18").Total / 2
                End If
            End If

            mCTS("EX18").Total = mCTS("18").Exento

            mCTS("18").Gravado = mCTS("18").Total - mCTS("18").Exento


        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays only when DVIG − DAUS is non-zero and some input is present. The first non-zero of
    ''' Cap3, Cap2 and Cap1 picks the rule. With Cap3, it acts as the rate and Cap2 as the days;
    ''' otherwise the rate is gPARAMS02.PrimaDominical.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TAD1 As Double
            Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            TAD1 = mCP("DVIG").Total - mCP("DAUS").Total
            'Pagar Prima Dominical Devengada Vigentes sin incluir Dias de Ausencia Automaticos.
            If TAD1 <> 0 Then

                If mCP("19").Cap1 <> 0 Or mCP("19").Cap2 <> 0 Or mCP("19").Cap3 <> 0 Or mCP("19").Capturado Then
                    If mCP("19").Cap3 <> 0 Then
                        mCP("19").Total = mCP("19").Cap2 * mTRA.SueldoDiario * mCP("19").Cap3
                        Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Exemption is up to one minimum wage per day. Only the excess is added to
                        ' PGR1, and EX19 is set to the exempt part.
                        If mCP("19").Total > mSalarioMinimo * mCP("19").Cap2 Then
                            mCP("EX19").Total = mSalarioMinimo * mCP("19").Cap2
                            mCP("PGR1").Total += (mCP("19").Total - (mSalarioMinimo * mCP("19").Cap2))
                            mCP("19").Exento = mSalarioMinimo * mCP("19").Cap2
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        Else
                            mCP("EX19").Total = mCP("19").Total
                            mCP("19").Exento = mCP("19").Total
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        End If
                    ElseIf mCP("19").Cap2 <> 0 Then
                        ' For example, Cap2 = 2, SueldoDiario = 500 and a rate of 0.25 give 250.
                        ' With a minimum of 200 the cap is 400, so all 250 is exempt and PGR1 is
                        ' unchanged.
                        mCP("19").Total = mCP("19").Cap2 * mTRA.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If mCP("19").Total > mSalarioMinimo * mCP("19").Cap2 Then
                            mCP("EX19").Total = mSalarioMinimo * mCP("19").Cap2
                            mCP("PGR1").Total += (mCP("19").Total - (mSalarioMinimo * mCP("19").Cap2))
                            mCP("19").Exento = mSalarioMinimo * mCP("19").Cap2
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        Else
                            mCP("EX19").Total = mCP("19").Total
                            mCP("19").Exento = mCP("19").Total
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        End If

                    ElseIf mCP("19").Cap1 <> 0 Then
                        ' Only this Cap1 path applies the exclusions and the Sunday rest-day
                        ' check. The lists are searched for ",key," exactly as stored, without
                        ' adding outer commas or removing spaces. A key matches only where the
                        ' stored list has commas on both sides of it.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRA.TipoTrabajador.Trim & ",") Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRA.ClaveDepartamento.Trim & ",") Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRA.ClavePuesto.Trim & ",") Then Exit Function

                        ' Workers with Sunday as a rest day get nothing from this path.
                        If mTRA.Descanso1.Trim = "DOMINGO" Or mTRA.Descanso2.Trim = "DOMINGO" Then
                            Exit Function
                        End If

                        mCP("19").Total = mCP("19").Cap1 * mTRA.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If mCP("19").Total > mSalarioMinimo * mCP("19").Cap1 Then
                            mCP("EX19").Total = mSalarioMinimo * mCP("19").Cap1
                            mCP("PGR1").Total += (mCP("19").Total - (mSalarioMinimo * mCP("19").Cap1))
                            mCP("19").Exento = mSalarioMinimo * mCP("19").Cap1
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        Else
                            mCP("EX19").Total = mCP("19").Total
                            mCP("19").Exento = mCP("19").Total
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        End If
                    End If
                End If
            End If
            ' Skipped by the early exits above. Otherwise EX19 is added to EXEN even when no
            ' branch set it in this call, so its earlier value counts.
            mCP("EXEN").Total += mCP("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' With a capture, pays Cap1 days at the daily wage (copied into DVAC.Cap1), or else Cap2 as an
    ''' amount. Without one, pays DVAC.Total days and records them in Cap1; if DVAC.Total &lt;= 0,
    ''' Total is kept. Everything is added to PGR1 and taxed.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            If mCP("20").Capturado Then
                If mCP("20").Cap1 <> 0 Then
                    mCP("20").Total = mCP("20").Cap1 * mTRA.SueldoDiario
                    mCP("DVAC").Cap1 = mCP("20").Cap1
                Else
                    mCP("20").Total = mCP("20").Cap2
                End If
            Else
                If mCP("DVAC").Total > 0 Then
                    mCP("20").Total = mTRA.SueldoDiario * mCP("DVAC").Total
                    mCP("20").Cap1 = mCP("DVAC").Total
                End If
            End If
            mCP("PGR1").Total += mCP("20").Total

            mCP("20").Exento = 0
            mCP("20").Gravado = mCP("20").Total - mCP("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays a vacation amount proportional to this period's days. It uses the vacation days for the
    ''' worker's type and seniority from dbTIPOSINTEGRACION.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim v_Ant As Integer

            Dim cantdias As Integer
            cantdias = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim Dia31Q As Integer = 0

            ' Adds one day when all of these hold: the period's starting month has 31 days, the
            ' category starts with Q, the period closes the month, the worker type starts with C,
            ' and PagoConfianza is on.
            If cantdias = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                Dia31Q = 1
            End If


            ' Completed years at the period end, plus 1. Hired in December with the period ending
            ' the next January gives 0 + 1 = 1.
            v_Ant = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Quotes in the worker type are doubled for the filter. With no matching row the
            ' factor stays 0, and so does the amount.
            Dim Rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & v_Ant & "'")
            Dim v_Vacper As Integer = 0
            Dim v_PrimaV As Double = 0
            Dim v_factorV As Double = 0
            If Rows.Length > 0 Then
                v_Vacper = Rows(0)("dias_vacaciones")
                v_PrimaV = Rows(0)("porcentaje_prima")

                ' This is a factor per day: 12 vacation days give 12 / 365 ≈ 0.0329.
                v_factorV = v_Vacper / 365
            End If

            ' The same factor goes into concept 21's Cap1 and marks 21 as captured, so anything
            ' reading concept 21 afterwards sees it as a capture.
            mCP("21").Cap1 = v_factorV
            mCP("21").Capturado = True

            mCP("20A").Cap1 = v_factorV
            ' For example, factor 0.0329, DNOM 15, DPEND 0, Dia31Q 1 and SueldoDiario 500 give 16
            ' × 0.0329 × 500 ≈ 263. The amount is fully taxed and not added to PGR1.
            mCP("20A").Total = v_factorV * (mCP("DNOM").Total + mCP("DPEND").Total + Dia31Q) * mTRA.SueldoDiario
            mCP("20A").Exento = 0
            mCP("20A").Gravado = mCP("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

#End Region

#End Region
End Class
