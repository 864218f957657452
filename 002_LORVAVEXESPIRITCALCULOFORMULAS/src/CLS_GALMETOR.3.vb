' Payroll concept calculations for one worker and one period. Each method reads the captured
' inputs of one concept in the shared Conceptos collection (Capturado, Cap1, Cap2, Cap3), sets its
' Total, and then splits that Total into Exento and Gravado. Most methods also add to accumulator
' concepts such as PGR1, EXEN, EX10, EX17, EX18 and EX19, and several read day counters such as
' DVIG, DVAC and DAUS, so the collection must already hold those values. Order matters: p_10C uses
' the Exento values of 10, 17 and 18 as they stand when it runs, and p_20A marks concept 21 as
' captured for whatever computes it later. Each method catches its own exceptions and shows a
' message box, so a failure leaves the concept partly updated and the run continues.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_GALMETOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Runs only when 10C is captured; otherwise its Total, Exento and accumulators stay as they
    ''' were. Cap1 is the hour count, paid at double the hourly rate (SueldoDiario / 7). For
    ''' example, Cap1 = 4 and SueldoDiario = 350 give 50 per hour, 100 doubled, and a Total of 400.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'PRIMERAS 20 HORAS EXTRAS FIJAS DOBLES, CONTRATO COLECTIVO DE TRABAJO
        Try

            Dim Periodo = mPERIODO
            Dim Conceptos = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR

            If Conceptos("10C").Capturado Then
                Conceptos("10C").Total = Conceptos("10C").Cap1 * (Trabajador.SueldoDiario / 7) * 2
                Conceptos("10C").Exento = 0
                Conceptos("10C").Gravado = 0
                ' Minimum wage for this worker and period; MgFP, five times that, is the exemption
                ' ceiling used below.
                Dim smgFP As Double = GetSalarioMinimo_(Trabajador, Periodo)
                Dim MgFP As Double = smgFP * 5

                ' A zero Total leaves Exento and Gravado at the zeros set above and adds nothing
                ' to EX10 or EXEN.
                If Conceptos("10C").Total <> 0 Then


                    'EXENTO HASTA EL DOBLE DEL SALARIO MINIMO
                    If Trabajador.SueldoDiario <= smgFP Then
                        Conceptos("10C").Exento = Conceptos("10C").Total
                        Conceptos("10C").Gravado = 0
                    Else
                        ' Otherwise half is exempt, capped at MgFP. For example, with smgFP = 250
                        ' (MgFP = 1250) and Total = 400, half is 200, which is under the cap, so
                        ' 200 is exempt and 200 is taxed.
                        If Conceptos("10C").Total / 2 <= MgFP Then
                            Conceptos("10C").Exento = Conceptos("10C").Total / 2
                            Conceptos("10C").Gravado = Conceptos("10C").Total / 2
                        Else
                            Conceptos("10C").Exento = MgFP
                            Conceptos("10C").Gravado = Conceptos("10C").Total - MgFP
                        End If

                        ' Sum of the exempt amounts already set on 10, 17 and 18. It does not
                        ' include 10C's own exempt amount.
                        Dim xExentoTopeMgFP As Double = Conceptos("10").Exento + Conceptos("17").Exento + Conceptos("18").Exento

                        ' Once the other concepts have used up more than MgFP, none of 10C is
                        ' exempt.
                        If xExentoTopeMgFP > MgFP Then
                            Conceptos("10C").Exento = 0
                            Conceptos("10C").Gravado = Conceptos("10C").Total
                        End If
                    End If

                    ' Both accumulators grow by the final exempt amount, so calling this twice in
                    ' one run would count it twice.
                    Conceptos("EX10").Total += Conceptos("10C").Exento
                    Conceptos("EXEN").Total += Conceptos("10C").Exento
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If captured, Total is Cap1; if not, Total keeps its prior value. Either way the amount is
    ''' added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS

            If Conceptos("12").Capturado Then
                Conceptos("12").Total = Conceptos("12").Cap1
            End If

            Conceptos("PGR1").Total += Conceptos("12").Total

            Conceptos("12").Exento = 0
            Conceptos("12").Gravado = Conceptos("12").Total - Conceptos("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Set when the amount must be computed from day counters rather than taken from Cap1.
        Dim Continuar As Boolean = False
        Dim dVigDR As Double = 0, dCOBV As Double = 0
        Try


            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            Dim dSBA As Double = gPARAMS02.SalarioMinimoDf
            Dim nDias As Integer = Periodo.Dias

            'inicializar importes
            Dim xImporte As Double = 0

            ' Total is reset first, so companies outside the list below end with 13 at zero and
            ' Exento/Gravado untouched.
            Conceptos("13").Total = xImporte
            If Trabajador.ClaveCompania.Trim = "001" Or Trabajador.ClaveCompania.Trim = "002" Or Trabajador.ClaveCompania.Trim = "003" Or Trabajador.ClaveCompania.Trim = "004" Or Trabajador.ClaveCompania.Trim = "005" Then
                ' A captured nonzero Cap1 is used as is. A captured zero Cap1 computes the amount
                ' only when Cap3 = 1, and otherwise forces zero. An uncaptured concept always goes
                ' to the computation.
                If mCONCEPTOS("13").Capturado Then
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        xImporte = mCONCEPTOS("13").Total
                    Else
                        If mCONCEPTOS("13").Cap3 = 1 Then
                            Continuar = True
                        Else
                            xImporte = 0
                            mCONCEPTOS("13").Total = xImporte
                        End If
                    End If
                Else
                    Continuar = True
                End If
                If Continuar Then
                    ' Single quotes in the worker key are doubled so the DataTable.Select filter
                    ' stays a valid string literal.
                    Dim dtREGISTROSEXTRAS() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Trabajador.Clave.Trim.Replace("'", "''") & "'")
                    Dim vCA As Boolean = False
                    If dtREGISTROSEXTRAS.Length > 0 Then
                        ' Only the first matching row is read. A DBNull flag, or no row at all,
                        ' leaves vCA False and the amount at zero.
                        vCA = IIf(Not IsDBNull(dtREGISTROSEXTRAS(0).Item("COMP_EJECUTIVA")), dtREGISTROSEXTRAS(0).Item("COMP_EJECUTIVA"), False)
                    End If
                    If vCA Then
                        'Validar que el departamento paga Caja de Ahorro
                        If Trabajador.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & Trabajador.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        'Validar que el puesto paga Caja de Ahorro
                        If Trabajador.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & Trabajador.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        Dim MesesdeVacaciones As Double = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total
                        ' Day count: DVIG + DVAC + DIASC + DPEND − DAUS + DIASO, floored at zero.
                        ' The value assigned on the line above is replaced by this total.
                        dVigDR = Conceptos("DVAC").Total + Conceptos("DIASC").Total + Conceptos("DPEND").Total
                        dCOBV = Conceptos("DAUS").Total
                        MesesdeVacaciones = Conceptos("DVIG").Total + dVigDR - dCOBV
                        MesesdeVacaciones += Conceptos("DIASO").Total
                        If MesesdeVacaciones <= 0 Then
                            MesesdeVacaciones = 0
                        End If
                        Dim PprimaV As Double = 0.13
                        ' Ceiling: 10 × SalarioMinimoDf × 0.13 per day, because ×30 and /30
                        ' cancel. For example, SalarioMinimoDf = 250 over 15 days gives 4875.
                        Dim IPrimaV As Double = dSBA * 10 * 30 * 0.13 / 30 * MesesdeVacaciones
                        ' With SueldoDiario = 2000 over 15 days this gives 3900, under the 4875
                        ' ceiling. With 3000 it gives 5850 and is cut to 4875.
                        xImporte = Trabajador.SueldoDiario * 0.13 * MesesdeVacaciones
                        If xImporte > IPrimaV Then
                            xImporte = IPrimaV
                        End If
                        ' Cap2 keeps the computed amount alongside Total.
                        Conceptos("13").Cap2 = xImporte
                        Conceptos("13").Total = xImporte

                    End If
                End If

                Conceptos("13").Exento = 0
                ' Fully taxable. xImporte also carries a captured Cap1 amount, so Gravado matches
                ' Total in every branch that reaches here.
                Conceptos("13").Gravado = xImporte

            End If


        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 12: a captured Cap1 becomes Total, which is added to PGR1 and fully
    ''' taxed.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS

            If Conceptos("13A").Capturado Then
                Conceptos("13A").Total = Conceptos("13A").Cap1
            End If

            Conceptos("PGR1").Total += Conceptos("13A").Total

            Conceptos("13A").Exento = 0
            Conceptos("13A").Gravado = Conceptos("13A").Total - Conceptos("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gated on a nonzero Cap1 instead of Capturado. A zero Cap1 keeps the prior Total, which is
    ''' still added to PGR1.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS

            If Conceptos("14").Cap1 <> 0 Then
                Conceptos("14").Total = Conceptos("14").Cap1
            End If

            Conceptos("PGR1").Total += Conceptos("14").Total

            Conceptos("14").Exento = 0
            Conceptos("14").Gravado = Conceptos("14").Total - Conceptos("14").Exento

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 counts double shifts, each paid at twice the daily wage. A captured zero Cap1 forces
    ''' zero. Cap2 is then added as a fixed amount; for example, Cap1 = 3, SueldoDiario = 400 and
    ''' Cap2 = 100 give 2400 + 100 = 2500.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos = mCONCEPTOS

            If Conceptos("15").Capturado Then
                If Conceptos("15").Cap1 <> 0 Then
                    Conceptos("15").Total = Conceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    Conceptos("15").Total = 0
                End If
            Else
                Conceptos("15").Total = Conceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            Conceptos("15").Total += Conceptos("15").Cap2
            Conceptos("PGR1").Total += Conceptos("15").Total

            Conceptos("15").Exento = 0
            Conceptos("15").Gravado = Conceptos("15").Total - Conceptos("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If captured, Cap1 days of wage are used, or the Cap2 amount when Cap1 is zero. The result is
    ''' fully exempt and is not added to PGR1.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS

            If Conceptos("16").Capturado Then


                If Conceptos("16").Cap1 <> 0 Then
                    Conceptos("16").Total = Conceptos("16").Cap1 * Trabajador.SueldoDiario
                Else
                    Conceptos("16").Total = Conceptos("16").Cap2
                End If

            End If

            Conceptos("16").Exento = Conceptos("16").Total
            Conceptos("16").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If captured, Total starts at Cap1. If not, Cap2 is added onto whatever Total already holds,
    ''' so the result depends on the value left from before.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS

            If Conceptos("16A").Capturado Then
                Conceptos("16A").Total = Conceptos("16A").Cap1
            End If

            Conceptos("16A").Total += Conceptos("16A").Cap2
            Conceptos("PGR1").Total += Conceptos("16A").Total

            Conceptos("16A").Exento = 0
            Conceptos("16A").Gravado = Conceptos("16A").Total - Conceptos("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as 16A: an optional captured Cap1, plus Cap2, added to PGR1 and fully taxed.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS

            If Conceptos("16B").Capturado Then
                Conceptos("16B").Total = Conceptos("16B").Cap1
            End If

            Conceptos("16B").Total += Conceptos("16B").Cap2
            Conceptos("PGR1").Total += Conceptos("16B").Total

            Conceptos("16B").Exento = 0
            Conceptos("16B").Gravado = Conceptos("16B").Total - Conceptos("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as 16A and 16B for concept 17B.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS

            If Conceptos("17B").Capturado Then
                Conceptos("17B").Total = Conceptos("17B").Cap1
            End If

            Conceptos("17B").Total += Conceptos("17B").Cap2
            Conceptos("PGR1").Total += Conceptos("17B").Total

            Conceptos("17B").Exento = 0
            Conceptos("17B").Gravado = Conceptos("17B").Total - Conceptos("17B").Exento

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is always recomputed: Cap1 days at double wage plus the Cap2 amount. The full Total
    ''' goes to PGR1 before the exempt split.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS
            Dim Periodo = mPERIODO
            Dim mTopeExe As Double

            mTopeExe = GetSalarioMinimo_(Trabajador, Periodo)

            Conceptos("17").Total = Conceptos("17").Cap1 * Trabajador.SueldoDiario * 2 + Conceptos("17").Cap2
            Conceptos("PGR1").Total += Conceptos("17").Total
            Conceptos("17").Exento = 0

            ' Half of Total is exempt, capped at 5× the minimum wage when Cap1 is under 2 and at
            ' 10× otherwise. For example, Cap1 = 3, SueldoDiario = 1000 and a minimum of 250 give
            ' Total 6000, half 3000, cap 2500, so 2500 is exempt and 3500 taxed.
            If Conceptos("17").Cap1 < 2 Then
                If Conceptos("17").Total / 2 > (mTopeExe * 5) Then
                    Conceptos("17").Exento = (mTopeExe * 5)
                Else : Conceptos("17").Exento = Conceptos("17").Total / 2
                End If
            Else
                If Conceptos("17").Total / 2 > (mTopeExe * 10) Then
                    Conceptos("17").Exento = (mTopeExe * 10)
                Else : Conceptos("17").Exento = Conceptos("17").Total / 2
                End If
            End If

            ' EX17 is overwritten, not accumulated, so it holds only this concept's exempt amount.
            Conceptos("EX17").Total = Conceptos("17").Exento
            Conceptos("17").Gravado = Conceptos("17").Total - Conceptos("17").Exento


        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_17 for concept 18: double pay for Cap1 days plus Cap2, half exempt under the same
    ''' 5× or 10× minimum-wage caps, with EX18 overwritten.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS
            Dim Periodo = mPERIODO
            Dim mTopeExe As Double

            mTopeExe = GetSalarioMinimo_(Trabajador, Periodo)

            Conceptos("18").Total = Conceptos("18").Cap1 * Trabajador.SueldoDiario * 2 + Conceptos("18").Cap2
            Conceptos("PGR1").Total += Conceptos("18").Total

            Conceptos("18").Exento = 0

            If Conceptos("18").Cap1 < 2 Then
                If Conceptos("18").Total / 2 > (mTopeExe * 5) Then
                    Conceptos("18").Exento = (mTopeExe * 5)
                Else : Conceptos("18").Exento = Conceptos("18").Total / 2
                End If
            Else
                If Conceptos("18").Total / 2 > (mTopeExe * 10) Then
                    Conceptos("18").Exento = (mTopeExe * 10)
                Else : Conceptos("18").Exento = Conceptos("18").Total / 2
                End If
            End If

            Conceptos("EX18").Total = Conceptos("18").Exento
            Conceptos("18").Gravado = Conceptos("18").Total - Conceptos("18").Exento


        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Trabajador = mTRABAJADOR
            Dim Periodo = mPERIODO
            Dim Conceptos = mCONCEPTOS
            ' Nothing is computed when effective days (DVIG − DAUS) are zero, but the final EXEN
            ' step still adds whatever EX19 holds.
            Dim DVIGR As Double = Conceptos("DVIG").Total - Conceptos("DAUS").Total

            If Not DVIGR = 0 Then
                If Not Conceptos("19").Cap1 = 0 Or Not Conceptos("19").Cap2 = 0 Or Not Conceptos("19").Cap3 = 0 Or Conceptos("19").Capturado Then

                    ' Branch priority: a nonzero Cap3 is used as the rate on Cap2 days, then Cap2
                    ' days at the PrimaDominical parameter, then Cap1 days at that parameter after
                    ' the exclusion checks.
                    If Not Conceptos("19").Cap3 = 0 Then
                        Conceptos("19").Total = (Conceptos("19").Cap2 * Trabajador.SueldoDiario) * Conceptos("19").Cap3
                        Dim topeExe As Double = GetSalarioMinimo_(Trabajador, Periodo)
                        ' The exempt cap is one minimum wage per day counted. Only the excess over
                        ' the cap goes to PGR1; under the cap, nothing is added to PGR1.
                        If Conceptos("19").Total > topeExe * Conceptos("19").Cap2 Then
                            Conceptos("EX19").Total = topeExe * Conceptos("19").Cap2
                            Conceptos("PGR1").Total += Conceptos("19").Total - (topeExe * Conceptos("19").Cap2)
                            Conceptos("19").Exento = topeExe * Conceptos("19").Cap2
                            Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                        Else
                            Conceptos("EX19").Total = Conceptos("19").Total
                            Conceptos("19").Exento = Conceptos("19").Total
                            Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                        End If
                    Else
                        If Not Conceptos("19").Cap2 = 0 Then
                            ' For example, Cap2 = 2, SueldoDiario = 500 and PrimaDominical = 0.25
                            ' give 250. Against a minimum of 250 the cap is 500, so all 250 is
                            ' exempt.
                            Conceptos("19").Total = (Conceptos("19").Cap2 * Trabajador.SueldoDiario) * gPARAMS02.PrimaDominical
                            Dim topeExe As Double = GetSalarioMinimo_(Trabajador, Periodo)
                            If Conceptos("19").Total > topeExe * Conceptos("19").Cap2 Then
                                Conceptos("EX19").Total = topeExe * Conceptos("19").Cap2
                                Conceptos("PGR1").Total += Conceptos("19").Total - (topeExe * Conceptos("19").Cap2)
                                Conceptos("19").Exento = topeExe * Conceptos("19").Cap2
                                Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                            Else
                                Conceptos("EX19").Total = Conceptos("19").Total
                                Conceptos("19").Exento = Conceptos("19").Total
                                Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                            End If
                        Else
                            If Not Conceptos("19").Cap1 = 0 Then
                                'No paga prima dominical a los tipos de trabajador especificados
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & Trabajador.TipoTrabajador.Trim & ",") <> 0 Then
                                    Exit Function
                                End If
                                'No paga prima dominical a los departamentos especificados
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & Trabajador.ClaveDepartamento.Trim & ",") <> 0 Then
                                    Exit Function
                                End If

                                'No paga prima dominical a los puestos especificados
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & Trabajador.ClavePuesto.Trim & ",") <> 0 Then
                                    Exit Function
                                End If

                                'No paga prima dominical si al trabajador le toco domingo como descanso
                                'para evitar el doble sobrepago
                                If Trabajador.Descanso1.Trim = "DOMINGO" Or Trabajador.Descanso2.Trim = "DOMINGO" Then
                                    Exit Function
                                End If

                                Conceptos("19").Total = (Conceptos("19").Cap1 * Trabajador.SueldoDiario) * gPARAMS02.PrimaDominical
                                Dim topeExe As Double = GetSalarioMinimo_(Trabajador, Periodo)

                                If Conceptos("19").Total > topeExe * Conceptos("19").Cap1 Then
                                    Conceptos("EX19").Total = topeExe * Conceptos("19").Cap1
                                    Conceptos("PGR1").Total += Conceptos("19").Total - (topeExe * Conceptos("19").Cap1)
                                    Conceptos("19").Exento = topeExe * Conceptos("19").Cap1
                                    Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                                Else
                                    Conceptos("EX19").Total = Conceptos("19").Total
                                    Conceptos("19").Exento = Conceptos("19").Total
                                    Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Runs on every path that does not exit early, adding EX19 as it stands, whether or
            ' not it was set in this call.
            Conceptos("EXEN").Total += Conceptos("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If captured, Cap1 days at daily wage are used and copied into DVAC.Cap1, or the Cap2 amount
    ''' when Cap1 is zero. If not captured, DVAC.Total supplies the days and is written back into
    ''' Cap1. A non-positive DVAC.Total keeps the prior Total.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Conceptos = mCONCEPTOS

            If Conceptos("20").Capturado Then
                If Conceptos("20").Cap1 <> 0 Then
                    Conceptos("20").Total = Conceptos("20").Cap1 * Trabajador.SueldoDiario

                    Conceptos("DVAC").Cap1 = Conceptos("20").Cap1

                Else
                    Conceptos("20").Total = Conceptos("20").Cap2
                End If
            Else
                If Conceptos("DVAC").Total > 0 Then

                    Conceptos("20").Total = Trabajador.SueldoDiario * Conceptos("DVAC").Total
                    Conceptos("20").Cap1 = Conceptos("DVAC").Total
                End If
            End If

            ' Vacation pay goes fully to PGR1 and is fully taxed.
            Conceptos("PGR1").Total += Conceptos("20").Total

            Conceptos("20").Exento = 0
            Conceptos("20").Gravado = Conceptos("20").Total - Conceptos("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes proportional vacation pay for the days paid in this payroll, using vacation days
    ''' per year of service from dbTIPOSINTEGRACION.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos = mCONCEPTOS
            Dim _Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim _Periodo As CLS_PERIODO = mPERIODO

            Dim mDiasMesActual As Integer
            Dim nDVIG As Integer

            ' Days in the month of the period's start date; only a 31-day month can add the extra
            ' day below.
            mDiasMesActual = DateTime.DaysInMonth(Year(_Periodo.FechaInicial), Month(_Periodo.FechaInicial))

            Dim nDiasVacDescansados As Integer = 0
            ' The extra day applies only when all of these hold: a 31-day month, a category
            ' starting with "Q", a month-end period, a worker type starting with "C", and
            ' PagoConfianza on.
            If mDiasMesActual = 31 And (Mid(_Periodo.Categoria, 1, 1) = "Q" And _Periodo.IsMesFin And Mid(_Trabajador.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then nDiasVacDescansados = 1
            ' Completed years of service, counted by anniversaries, plus one. Hired in
            ' December with the period ending the next January gives 0 + 1 = 1.
            nDVIG = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            ' The lookup matches the worker type as CLAVE_FACTOR and the seniority as a quoted
            ' string, with single quotes in the type doubled for the Select filter.
            Dim dtLUS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & nDVIG & "'")

            Dim diasven As Integer = 0
            Dim TpaPrimV As Double = 0
            Dim proriciondia As Double = 0

            ' No matching row leaves the proportion at zero, so 20A's Total and 21's Cap1 both
            ' become zero.
            If dtLUS.Length > 0 Then

                diasven = dtLUS(0).Item("dias_vacaciones")
                TpaPrimV = dtLUS(0).Item("porcentaje_prima")

                ' Daily accrual uses floating division. For example, 12 vacation days give 12 /
                ' 365 ≈ 0.032877.
                proriciondia = diasven / 365


            End If

            ' Marks concept 21 as captured with the proportion in Cap1, so a later calculation of
            ' 21 sees it as captured input.
            Conceptos("21").Cap1 = proriciondia
            Conceptos("21").Capturado = True

            Conceptos("20A").Cap1 = proriciondia

            ' Proportion × (DNOM + DPEND + extra day) × daily wage. For example, 0.032877 × 15 ×
            ' 500 ≈ 246.58.
            Conceptos("20A").Total = proriciondia * (Conceptos("DNOM").Total + Conceptos("DPEND").Total + nDiasVacDescansados) * _Trabajador.SueldoDiario

            Conceptos("20A").Exento = 0
            ' Fully taxable, and not added to PGR1.
            Conceptos("20A").Gravado = Conceptos("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

End Class
