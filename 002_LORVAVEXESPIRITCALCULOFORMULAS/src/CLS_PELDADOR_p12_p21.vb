' Each function below computes one payroll concept for a worker in a period. It reads the capture
' fields (Capturado, Cap1, Cap2, Cap3) of a concept fetched by its code from the concepts
' collection, and writes Total, Exento and Gravado back onto that same object. Several functions
' also add into shared accumulator concepts such as "PGR1" and "EXEN", and some read other
' concepts' totals, so the collection is state shared between calls and their order matters.
' Exempt caps come from multiples of GetSalarioMinimo_. Any exception is shown in a message box,
' and the concepts keep whatever was written before the failure.
Imports System.Math
Imports Processor.LORVAVEX.DB.SQL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns four values: index 0 is the total, 1 is the exempt part and 2 is the taxed part;
    ''' index 3 is never written. On an exception the array is not returned and the function yields
    ''' Nothing after the message box.
    ''' </summary>
    Public Overridable Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Try
            Dim arrFestivo(3) As Double

            Dim trabajador As CLS_TRABAJADORc
            trabajador = mTRABAJADOR

            Dim periodo As LORVAVEX.ESPIRIT.CLS_PERIODO
            periodo = mPERIODO

            Dim SMO As Double
            SMO = GetSalarioMinimo_(trabajador, periodo)

            Dim Exento As Double
            ' The cap is five minimum salaries per nExentos unit. For example SMO 100 and nExentos
            ' 1 give a cap of 500.
            Exento = SMO * 5 * nExentos

            Dim SueldoDiario As Double
            SueldoDiario = trabajador.SueldoDiario

            ' Days are paid at double the daily salary. For example salary 200 and 3 days give
            ' 1200.
            arrFestivo(0) = SueldoDiario * 2.0 * Dias

            Select Case True
                ' At or below the minimum salary the whole amount is exempt and index 2 stays 0.
                Case trabajador.SueldoDiario <= SMO
                    arrFestivo(1) = arrFestivo(0)

                Case Else
                    ' MontoAnterior is the amount already counted toward the cap. With total 1200,
                    ' cap 500 and MontoAnterior 0, the half of 600 exceeds the cap, so exempt is
                    ' 500 and taxed is 700. Exempt plus taxed always equals index 0 in this
                    ' branch.
                    If ((arrFestivo(0) / 2) + MontoAnterior <= Exento) Then
                        arrFestivo(1) = (arrFestivo(0) / 2)
                        arrFestivo(2) = (arrFestivo(0) / 2)
                    Else
                        arrFestivo(1) = Exento - MontoAnterior
                        arrFestivo(2) = arrFestivo(0) - Exento + MontoAnterior
                    End If
            End Select

            Return arrFestivo
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    Function p_12_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try

            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCols As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO

            ' Cap1 takes precedence over Cap2. When the concept is not captured, Total keeps
            ' whatever value it already held.
            If mCols("12").Capturado Then
                If mCols("12").Cap1 <> 0 Then
                    mCols("12").Total = mCols("12").Cap1
                ElseIf mCols("12").Cap2 <> 0 Then
                    mCols("12").Total = mCols("12").Cap2
                Else
                    mCols("12").Total = 0
                End If
            End If


            ' The bonus is fully taxed, so Gravado equals Total.
            mCols("12").Exento = 0
            mCols("12").Gravado = mCols("12").Total - mCols("12").Exento

            ' Total is added to PGR1 whether or not the concept was captured, so each call adds it
            ' again.
            mCols("PGR1").Total += mCols("12").Total

        Catch ex As Exception
            MessageBox.Show("p_12_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    Function p_13_Gratificaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As LORVAVEX.ESPIRIT.CLS_CONCEPTO
            mCon = mCONCEPTOS("13")


            ' Cap1 is a count of days paid at double daily salary, while Cap2 and Cap3 are amounts
            ' taken as they are. For example Cap1 2 with salary 300 gives 1200. The first nonzero
            ' field wins.
            If mCon.Capturado Then
                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf mCon.Cap2 <> 0 Then
                    mCon.Total = mCon.Cap2
                ElseIf mCon.Cap3 <> 0 Then
                    mCon.Total = mCon.Cap3
                Else
                    mCon.Total = 0
                End If
            Else
            End If

            mCon.Exento = 0
            mCon.Gravado = mCon.Total - mCon.Exento

        Catch ex As Exception
            MessageBox.Show("p_13_Gratificaciones : " & ex.Message)
        End Try
    End Function

    Function p_14_RetroActivo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As LORVAVEX.ESPIRIT.CLS_CONCEPTO
            mCon = mCONCEPTOS("14")


            ' The first nonzero field among Cap1, Cap2 and Cap3 becomes Total as a plain amount.
            ' Nothing here feeds PGR1 or EXEN.
            If mCon.Capturado Then
                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1
                ElseIf mCon.Cap2 <> 0 Then
                    mCon.Total = mCon.Cap2
                ElseIf mCon.Cap3 <> 0 Then
                    mCon.Total = mCon.Cap3
                Else
                    mCon.Total = 0
                End If
            Else
            End If

            mCon.Exento = 0
            mCon.Gravado = mCon.Total - mCon.Exento

        Catch ex As Exception
            MessageBox.Show("p_14_RetroActivo : " & ex.Message)
        End Try
    End Function

    Function p_16_Compensaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As LORVAVEX.ESPIRIT.CLS_CONCEPTO
            mCon = mCONCEPTOS("16")

            ' Same precedence as the retroactive concept: the first nonzero capture field is taken
            ' as the amount. An uncaptured concept keeps its prior Total.
            If mCon.Capturado Then
                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1
                ElseIf mCon.Cap2 <> 0 Then
                    mCon.Total = mCon.Cap2
                ElseIf mCon.Cap3 <> 0 Then
                    mCon.Total = mCon.Cap3
                Else
                    mCon.Total = 0
                End If
            End If
            mCon.Exento = 0
            mCon.Gravado = mCon.Total - mCon.Exento

        Catch ex As Exception
            MessageBox.Show("p_16_Compensaciones : " & ex.Message)
        End Try
    End Function

    Overridable Function p_17_TiempoExtraFestivoTrabajado(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim TotalFestivoLaborado As Double
            Dim mConcepto As LORVAVEX.ESPIRIT.CLS_CONCEPTO
            mConcepto = mCONCEPTOS("17")

            Dim SMO As Double
            SMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            Dim nExentos As Double
            ' Fixed at one, so the cap is always five minimum salaries, unlike SUB_FESTIVO_ where
            ' the caller supplies it.
            nExentos = 1

            Dim Exento As Double
            Exento = SMO * 5 * nExentos

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '' Captura


            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                ' Without a capture, the day count is summed from FestivoActual over every
                ' overtime entry. The count is stored in Cap1 so the result can be traced back to
                ' the days.
                For Each mTx As CLS_TIEMPoEXTRA In mTIEMPoEXTRA
                    TotalFestivoLaborado += mTx.FestivoActual
                Next

                mConcepto.Cap1 = TotalFestivoLaborado

                ' For example 3 holiday days at salary 200 give 2 × 200 × 3 = 1200.
                mConcepto.Total = (mTRABAJADOR.SueldoDiario * 2) * TotalFestivoLaborado

            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''  Exento


            Select Case True
                ' In this branch Exento is set to the full Total but Gravado is not assigned, so
                ' it keeps its previous value.
                Case mTRABAJADOR.SueldoDiario <= SMO ' Reglamentacion

                    mConcepto.Exento = mConcepto.Total
                Case Else
                    ' Half of the total is exempt up to the cap. With SMO 100 the cap is 500: a
                    ' total of 1200 has a half of 600, so Exento is 500 and Gravado is 700. A
                    ' total of 800 gives Exento 400 and Gravado 400.
                    If mConcepto.Total * 0.5 <= Exento Then
                        mConcepto.Exento = mConcepto.Total * 0.5
                        mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
                    Else
                        mConcepto.Exento = Exento
                        mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
                    End If
            End Select


        Catch ex As Exception
            MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " & ex.Message)
        End Try
    End Function

    Function p_18_DescansoTrab(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCon As LORVAVEX.ESPIRIT.CLS_CONCEPTO
            mCon = mCONCEPTOS("18")

            ' Same first-nonzero precedence as the concepts above. The concept is fully taxed.
            If mCon.Capturado Then
                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1
                ElseIf mCon.Cap2 <> 0 Then
                    mCon.Total = mCon.Cap2
                ElseIf mCon.Cap3 <> 0 Then
                    mCon.Total = mCon.Cap3
                Else
                    mCon.Total = 0
                End If
            End If

            mCon.Exento = 0
            mCon.Gravado = mCon.Total - mCon.Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DescansoTrab : " & ex.Message)
        End Try
    End Function

    Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Dias As Integer
            Dim TS As Double = 0
            Dim TS2 As Double = 0
            Dim NoPagaPrimaDominicalTT() As String
            Dim NoPagaPrimaDominicalDepto() As String
            Dim NoPagaPrimaDominicalPuesto() As String

            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim collConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Nothing is computed unless the concept is captured, but the EX19 total is still
            ' added to EXEN at the end.
            If collConceptos("19").Capturado Then
                ' The sum of both day counts sets the exempt cap. Assigning it to an Integer
                ' rounds any fractional days.
                Dias = collConceptos("19").Cap1 + collConceptos("19").Cap2
                If collConceptos("19").Cap2 <> 0 Then
                    ' Cap2 days are paid without checking the exclusion lists below.
                    TS2 = collConceptos("19").Cap2 * trabajador.SueldoDiario * gPARAMS02.PrimaDominical   'PArams
                End If
                If collConceptos("19").Cap1 <> 0 Then
                    ' The parameters are comma-separated lists. The worker's value is trimmed
                    ' before comparison but list entries are not, so entries must have no spaces
                    ' around the commas.
                    NoPagaPrimaDominicalTT = gPARAMS02.NoPagaPrimaDominicalTT.Split(",")
                    NoPagaPrimaDominicalDepto = gPARAMS02.NoPagaPrimaDominicalDepto.Split(",")
                    NoPagaPrimaDominicalPuesto = gPARAMS02.NoPagaPrimaDominicalPuesto.Split(",")

                    For ii = 0 To UBound(NoPagaPrimaDominicalTT)
                        If NoPagaPrimaDominicalTT(ii) = mTRABAJADOR.TipoTrabajador.Trim Then
                            ' A match leaves the function at once. Total, Exento and EXEN are then
                            ' not updated, and neither is the amount already computed for Cap2
                            ' days.
                            Exit Function
                        Else

                        End If
                    Next
                    For ii = 0 To UBound(NoPagaPrimaDominicalDepto)
                        If NoPagaPrimaDominicalDepto(ii) = mTRABAJADOR.ClaveDepartamento.Trim Then
                            Exit Function
                        Else

                        End If
                    Next
                    For ii = 0 To UBound(NoPagaPrimaDominicalPuesto)
                        If NoPagaPrimaDominicalPuesto(ii) = mTRABAJADOR.ClavePuesto.Trim Then
                            Exit Function
                        Else

                        End If
                    Next
                    ' A worker whose rest day is Sunday gets no premium for Cap1 days, and the
                    ' function also exits before any totals are written.
                    If trabajador.Descanso1.Trim = "DOMINGO" Or trabajador.Descanso2.Trim = "DOMINGO" Then
                        Exit Function
                    End If
                    TS = collConceptos("19").Cap1 * trabajador.SueldoDiario * gPARAMS02.PrimaDominical   'PArams
                End If
                collConceptos("19").Total = TS + TS2

                Dim decSMO As Double
                decSMO = GetSalarioMinimo_(trabajador, periodo)

                ' Exempt is capped at one minimum salary per day. For example SMO 100, Cap1 2,
                ' salary 300 and a premium rate of 0.25 give a Total of 150 against a cap of 200,
                ' so all 150 is exempt. EX19 mirrors Exento so that it can be added into EXEN.
                If collConceptos("19").Total > (decSMO * Dias) Then
                    collConceptos("EX19").Total = decSMO * Dias
                    collConceptos("19").Exento = decSMO * Dias
                    collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento
                Else
                    collConceptos("EX19").Total = collConceptos("19").Total
                    collConceptos("19").Exento = collConceptos("19").Total
                    collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento
                End If
            End If

            collConceptos("EXEN").Total += collConceptos("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    Function p_20_Vacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCols As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Capturado is not checked here; the first nonzero capture field wins. Cap1 is a
            ' number of days and is copied to DVAC.Cap1.
            If mCols("20").Cap1 <> 0 Then
                mCols("20").Total = mCols("20").Cap1 * trabajador.SueldoDiario
                mCols("DVAC").Cap1 = mCols("20").Cap1
            ElseIf mCols("20").Cap2 <> 0 Then
                mCols("20").Total = mCols("20").Cap2
            ElseIf mCols("20").Cap3 <> 0 Then
                mCols("20").Total = mCols("20").Cap3
            ElseIf mCols("DVAC").Total > 0 Then
                mCols("20").Total = trabajador.SueldoDiario * mCols("DVAC").Total
                mCols("20").Cap1 = mCols("DVAC").Total
            End If

            mCols("PGR1").Total += mCols("20").Total

            mCols("20").Exento = 0
            mCols("20").Gravado = mCols("20").Total - mCols("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCols As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            ' A captured value takes priority and ends the function early, skipping the
            ' proportional calculation.
            If mCols("20A").Capturado Then
                If mCols("20A").Cap1 <> 0 Then
                    mCols("20A").Total = mCols("20A").Cap1 * trabajador.SueldoDiario
                ElseIf mCols("20A").Cap2 <> 0 Then
                    mCols("20A").Total = mCols("20A").Cap2
                Else
                    mCols("20A").Total = 0
                End If

                mCols("PGR1").Total += mCols("20A").Total

                mCols("20A").Exento = 0
                mCols("20A").Gravado = mCols("20A").Total - mCols("20A").Exento

                Exit Function
            End If

            ' fnUltimoAniversario gives the anniversary date counted from FechaIngreso. If the
            ' leaving date falls before it, the count starts one year earlier.
            Dim UFechaA As Date = fnUltimoAniversario(trabajador.FechaIngreso)
            If trabajador.FechaBaja < UFechaA Then
                UFechaA = DateAdd(DateInterval.Year, -1, UFechaA)
            End If
            ' Both end dates are included, so leaving on the anniversary day itself counts as 1
            ' day.
            Dim DiasT As Integer = DateDiff(DateInterval.Day, UFechaA, trabajador.FechaBaja) + 1
            ' Entitled days accrue evenly over 365 days. For example 12 days of entitlement over
            ' 73 days worked gives 12 / 365 × 73 = 2.4 days, which is 720 at salary 300.
            Dim Vdiaria As Double = trabajador.PrestacionVacaciones / 365
            Dim Vproporcional As Double = CDbl(Vdiaria * DiasT)
            Dim TotalF As Double = Vproporcional * trabajador.SueldoDiario

            Dim PVA As Double = (TotalF + mCols("20A").Total) * (trabajador.PrestacionPrimaVacacional / 100)

            ' Cap1 holds the fractional day count, not a whole number of days.
            mCols("20A").Cap1 = Vproporcional
            mCols("20A").Total = TotalF
            mCols("PGR1").Total += TotalF

            mCols("20A").Exento = 0
            mCols("20A").Gravado = mCols("20A").Total - mCols("20A").Exento

        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function


    Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCols As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' This writes the same "20A" concept as p_20A_VacacionesProporcion, and both add to
            ' PGR1, so a run should call only one of them for a worker.
            If mCols("20A").Capturado Then
                'Calculo
                If mCols("20A").Cap1 <> 0 Then
                    mCols("20A").Total = mCols("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    mCols("DVAC").Cap1 = mCols("20A").Cap1
                Else
                    mCols("20A").Total = 0
                    ' Cap1 is zero in this branch, so DVAC.Cap1 is reset to 0.
                    mCols("DVAC").Cap1 = mCols("20A").Cap1
                End If
            Else
                ' Without a capture, DVAC.Total is used as the number of unused days.
                mCols("20A").Total = mTRABAJADOR.SueldoDiario * mCols("DVAC").Total
            End If

            mCols("PGR1").Total += mCols("20A").Total

            mCols("20A").Exento = 0
            mCols("20A").Gravado = mCols("20A").Total - mCols("20A").Exento


        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function


    Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CCS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CC As LORVAVEX.ESPIRIT.CLS_CONCEPTO
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR

            Dim period As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim ccsA As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' "P" selects the proportional calculation and "A" the anniversary one. Any other
            ' value leaves concept 21 untouched.
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                'Calculo PROPORCIONAL

                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(trab, period, CCS, ccsA)

            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                'Calculo
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(trab, period, CCS, ccsA)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CCS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CC As LORVAVEX.ESPIRIT.CLS_CONCEPTO
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR


            Dim period As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim ccsA As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim Exento21 As Double

            ' The yearly exemption is fifteen minimum salaries. For example SMO 100 gives 1500.
            Exento21 = GetSalarioMinimo_(trab, period) * 15

            If CCS("21").Capturado Then
                If CCS("21").Cap1 <> 0 Then
                    ' Cap1 is a number of days paid at 25% of the daily salary. Cap3 is a
                    ' percentage applied to the vacation totals.
                    CCS("21").Total = CCS("21").Cap1 * trab.SueldoDiario * 0.25
                ElseIf CCS("21").Cap2 <> 0 Then
                    CCS("21").Total = CCS("21").Cap2
                ElseIf CCS("21").Cap3 <> 0 Then
                    CCS("21").Total = (CCS("20").Total + CCS("20A").Total) * (CCS("21").Cap3 / 100) 'Parametro
                Else
                    CCS("21").Total = 0
                End If
            Else
                ' Without a capture, the premium is 25% of concepts 20 and 20A. Those two must
                ' therefore be computed before this call, or stale totals are used.
                CCS("21").Total = (CCS("20").Total + CCS("20A").Total) * 0.25 'Params
            End If

            Dim AcuPV As Double

            ' When annual totals are given, only the part of the yearly exemption not yet used is
            ' available. Without them, the full 1500 cap applies to every call.
            If Not ccsA Is Nothing Then
                CC = ccsA("EX21")

                ' At the start of the year nothing has been used yet, so the full amount is
                ' available.
                If period.IsAnioInicio Then
                    AcuPV = Exento21
                Else

                    ' The values are compared by their text form. Equal values give 0, which is
                    ' also what the subtraction would give.
                    If Exento21.ToString = CC.AcumuladoAnual.ToString Then
                        AcuPV = 0
                    Else
                        AcuPV = Exento21 - CC.AcumuladoAnual
                    End If

                End If

                ' If more than the cap has already been used, no exemption remains.
                If AcuPV < 0 Then
                    AcuPV = 0
                End If

                ' Strictly greater: when the remaining exemption equals the total, the next branch
                ' runs and gives the same split with zero added to PGR1.
                If AcuPV > CCS("21").Total Then
                    CCS("EX21").Total = CCS("21").Total
                    CCS("21").Exento = CCS("21").Total
                    CCS("21").Gravado = CCS("21").Total - CCS("21").Exento
                Else

                    ' For example 1200 already used out of 1500 leaves 300; a premium of 500 then
                    ' gives Exento 300 and Gravado 200, and the 200 is added to PGR1.
                    If AcuPV > 0 Then

                        CCS("EX21").Total = AcuPV
                        CCS("PGR1").Total += CCS("21").Total - AcuPV
                        CCS("21").Exento = AcuPV
                        CCS("21").Gravado = CCS("21").Total - CCS("21").Exento
                    Else
                        ' With no exemption left, a token 0.01 is recorded as exempt while Gravado
                        ' is the full Total, so Exento plus Gravado exceeds Total by 0.01.
                        CCS("EX21").Total = 0.01
                        CCS("21").Exento = 0.01
                        CCS("21").Gravado = CCS("21").Total
                    End If

                End If

            Else

                ' Without annual data, only the taxed excess over 1500 goes to PGR1. A zero or
                ' negative total falls to the fully exempt branch.
                If Exento21 < CCS("21").Total And CCS("21").Total > 0 Then
                    CCS("EX21").Total = Exento21
                    CCS("PGR1").Total += CCS("21").Total - Exento21
                    CCS("21").Exento = Exento21
                    CCS("21").Gravado = CCS("21").Total - CCS("21").Exento
                Else
                    CCS("EX21").Total = CCS("21").Total
                    CCS("21").Exento = CCS("21").Total
                    CCS("21").Gravado = CCS("21").Total - CCS("21").Exento
                End If
            End If

            ' Whatever EX21 now holds is added to the running exempt total, including the 0.01
            ' token.
            CCS("EXEN").Total += CCS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

End Class
