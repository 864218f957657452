' Works out the amount of each payroll perception concept for one worker and one period. Each
' method reads the captured inputs (Capturado, Cap1 to Cap3) of a concept in the shared concept
' collection, keyed by code, and writes its Total, Exento and Gravado. Several methods also add a
' taxable part into the group accumulators PGR1 or PGR2, so running a method twice counts that
' amount twice. Day counts such as DNOM, DPEND, DVAC, SEPD and DINCAP, and the concept 41C before
' 40B, must be filled in before the methods that read them. Any exception is shown in a message
' box and then swallowed, so concepts already written keep their partial values.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.Data
Imports LORVAVEX.Negocios
Imports LORVAVEX.Entidades
Imports LORVAVEX.Datos
Imports LORVAVEX.Procesos

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

    ' BONO_PRODUCTIVIDAD 29B
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is reset first, so an uncaptured 29B contributes zero to PGR1 instead of
                ' carrying over an earlier value.
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                ' The whole amount goes into PGR1 because Exento is fixed at zero below, which
                ' makes Gravado equal Total.
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            ' The error is only displayed, so the caller goes on to the next concept as if this
            ' one had finished.
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    'OTRAS PERCEPCIONES 29
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first non-zero capture wins, in the order Cap1, Cap2, Cap3. If all three are
                ' zero, Total is not reset and keeps whatever value it already held.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ' AGUINALDO_GRAVADO 30
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' A captured concept takes Cap1 as days, multiplied by the daily wage, or else Cap2 as
            ' a fixed amount. If neither is set, the total is zero.
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as a day count. An empty Cap1 gives a zero
                ' total.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The yearly exempt ceiling is 30 times the daily base. The base is the UMA when the
            ' concept's Exento_UMA flag is set and the minimum wage otherwise.
            Dim mExCalculadaAguinal As Double = IIf(mCONCEPTOS("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' Exempt aguinaldo already counted this year in the annual EX30 accumulator is taken
            ' off the ceiling and floored at zero. For example, a base of 100 gives 3000, and 1000
            ' already exempt leaves 2000.
            mExCalculadaAguinal -= mANUALES.Item("EX30").AcumuladoAnual
            mExCalculadaAguinal = IIf(mExCalculadaAguinal < 0, 0, mExCalculadaAguinal)


            ' Continuing the example, a Total of 2500 gives EX30 = 2000, Exento = 2000 and Gravado
            ' = 500, and adds 500 to PGR2. A Total of 1500 is wholly exempt and adds nothing to
            ' PGR2.
            If mCONCEPTOS("30").Total > mExCalculadaAguinal Then
                mCONCEPTOS("EX30").Total = mExCalculadaAguinal
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mExCalculadaAguinal
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    '30 AGUINALDO NOMINAL
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ExAguinaldoMax As Double
                Dim Dias As Integer
                Dim YearAg As Integer
                ' Unlike p_30_AGUINALDO_, this version neither subtracts the annual EX30
                ' accumulator from the 30-day ceiling nor adds anything to PGR2.
                Dim mBaseDias As Double = CDbl(IIf((.Item("30").Exento_UMA), gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                ExAguinaldoMax = mBaseDias * 30
                ' The day count of the period's starting month is used only to decide whether an
                ' extra day is paid on 31-day months.
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The captured amount is taken as money straight from Cap1, not as days.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1

                    ' The strict comparison sends a Total equal to the ceiling to the Else branch.
                    ' That still gives Exento = Total and Gravado = 0.
                    If ExAguinaldoMax > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = ExAguinaldoMax
                        .Item("30").Gravado = .Item("30").Total - ExAguinaldoMax
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim mDiaSumar As Integer = 0
                    ' One extra day is paid only when the month has 31 days, the period category
                    ' starts with Q, the period is the month's last, the worker type starts with C
                    ' and PagoConfianza is on.
                    If ((DiasMes = 31) And (Mid(mPERIODO.Categoria, 1, 1) = "Q") And (mPERIODO.IsMesFin)) And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then
                        mDiaSumar += 1
                    End If

                    'Calculo antiguedad
                    YearAg = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' DateDiff by year counts calendar-year boundaries, not anniversaries. For a
                    ' worker hired in November, a period ending in June three calendar years later
                    ' gives 3 + 1 = 4. The anniversary falls after the period end, so YearAg drops
                    ' to 3.
                    If mPERIODO.FechaFinal < DateAdd(DateInterval.Year, YearAg - 1, mTRABAJADOR.FechaIngreso) Then
                        YearAg -= 1
                    End If
                    Dim dr As DataRow(), DiasCalcular As Double
                    ' YearAg is the number of completed years of service plus 1. Adding 1 means
                    ' a worker still in the first year of service looks up antiguedad 1.
                    dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & YearAg & "'")
                    ' With no matching row, DiasCalcular keeps its default of zero, so the
                    ' computed aguinaldo and its exempt part are both zero.
                    If dr.Length > 0 Then
                        Dias = CInt(dr(0)("dias_aguinaldo"))
                        DiasCalcular = Dias / 365
                    End If
                    ' Cap1 is overwritten with the daily accrual factor (yearly aguinaldo days /
                    ' 365), so a later run on this branch sees the factor rather than a captured
                    ' value.
                    .Item("30").Cap1 = DiasCalcular

                    ' For example, 15 aguinaldo days gives about 0.0411 per day. Then 15 nominal
                    ' days plus 0 pending days, at a daily wage of 200, gives about 0.6164 days,
                    ' which is 123.29.
                    .Item("30").Total = (DiasCalcular * (.Item("DNOM").Total + .Item("DPEND").Total + mDiaSumar)) * mTRABAJADOR.SueldoDiario

                    If ExAguinaldoMax > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = ExAguinaldoMax
                        .Item("30").Gravado = .Item("30").Total - ExAguinaldoMax
                    End If

                    ' The exempt part is mirrored into EX30 so that concept holds the same value
                    ' as 30's Exento.
                    .Item("EX30").Total = .Item("30").Exento
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' If the concept is not captured, Total keeps whatever value it had on
                        ' entry and only the exempt split below is recalculated.
                        If mCONCEPTOS("31").Capturado Then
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
                        ' The exempt ceiling is 15 times the daily base, UMA or minimum wage by
                        ' the Exento_UMA flag. Nothing accumulated earlier in the year is
                        ' subtracted.
                        Dim mExCalculadaPtu As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' In both branches, PGR2 receives Total minus EX31, which is the same as
                        ' Gravado. With a base of 100 the ceiling is 1500, so a Total of 2000 adds
                        ' 500.
                        If .Item("31").Total > mExCalculadaPtu Then
                            .Item("EX31").Total = mExCalculadaPtu
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = mExCalculadaPtu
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
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ' GRATIFICACION ESPECIAL 31A
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' An uncaptured 31A is not reset, so a value set earlier is still added to PGR1
                ' below.
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ' GRATIF RETIRO 32B
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Cap3 is ignored here. A capture with Cap1 and Cap2 both zero clears the total,
                ' while an uncaptured concept keeps its previous Total.
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                ' This retirement bonus is added to PGR2, not PGR1, and counts fully as taxable.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    '40 Premio Puntualidad
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                Dim mCONCEPTO As CLS_CONCEPTO

                With mTRABAJADOR
                    With mPERIODO
                        Dim mFaltas As Double = mCONCEPTOS("02G").Cap1
                        Dim mIncapacidad As Double = mCONCEPTOS("02G").Cap2
                        Dim mSuspension As Double = mCONCEPTOS("02G").Cap3
                        Dim mVacaciones As Double = mCONCEPTOS("DVAC").Total
                        Dim mFaltaPuntualidad As Double = mCONCEPTOS("02T").Cap1
                        Dim Filtro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                               "and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' " & _
                                               "and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') " & _
                                               "and (tipo='F' or tipo='I' or tipo='S')"
                        Dim dr As DataRow()
                        dr = gdtFALTAS.Select(Filtro)
                        Dim RegistroFaltas As Double = dr.Length
                        ' The daily base is the UMA only when AplicaUma is exactly "SI". Any other
                        ' text selects the minimum wage.
                        Dim BaseIntegrable As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim BasePuntualidad As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The paid days are nominal + vacation + SEPD days, minus incapacity days,
                        ' floored at zero. For example, 15 + 0 + 0 - 2 gives 13.
                        Dim BaseDias As Double = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total - mCONCEPTOS.Item("DINCAP").Total
                        BaseDias = IIf(BaseDias < 0, 0, BaseDias)

                        ' The premium can never exceed one daily base per paid day. With a UMA of
                        ' 100 and 13 days, the cap is 1300.
                        Dim MaximoPermitido As Double = BaseIntegrable * BaseDias

                        ' A category starting with S is treated as a 7-day period, and any other
                        ' category as 15 days.
                        Dim DiasPeriodo As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)

                        mCONCEPTO = mCONCEPTOS.Item("40")
                        With mCONCEPTO
                            ' Captured amounts take the first non-zero of Cap1 to Cap3 and skip
                            ' both the formula and the cap below.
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
                                ' A worker whose key appears between commas in Trab_p_punt leaves
                                ' the function at once, with Total, Exento and Gravado untouched.
                                ' The list therefore needs a leading and a trailing comma for its
                                ' first and last keys.
                                If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                                    Exit Function
                                End If
                                ' Only factor categories S and C get a formula amount, and each
                                ' uses its own parameter. Other categories keep the Total they
                                ' came in with, which is still capped below.
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Or mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    Dim BaseFija As Double = IIf(mTRABAJADOR.CategoriaFactor.Trim = "S", gPARAMS02.PremioPuntualidadSp, gPARAMS02.PremioPuntualidadCp)
                                    If mTRABAJADOR.AltaEnPeriodo Then
                                        ' For a worker hired within the period, the amount is
                                        ' prorated over the period length. For example, a
                                        ' parameter of 0.1, a wage of 300, a 7-day period and 13
                                        ' paid days give 30 / 7 × 13 ≈ 55.71.
                                        .Total = ((BaseFija * mTRABAJADOR.SueldoDiario) / DiasPeriodo) * BaseDias
                                    ElseIf mTRABAJADOR.AltaEnPeriodo And mTRABAJADOR.FechaIngreso > mPERIODO.FechaInicial Then
                                        .Total = 0
                                    Else
                                        ' Otherwise the amount is the parameter times the daily
                                        ' wage for each paid day. With the same figures that is 30
                                        ' × 13 = 390, which is under the 1300 cap.
                                        .Total = (BaseFija * mTRABAJADOR.SueldoDiario) * BaseDias
                                    End If
                                End If
                                If .Total >= MaximoPermitido Then
                                    .Total = MaximoPermitido
                                End If

                            End If
                            ' This premium is fully taxable and, unlike 40B, is not added to PGR1.
                            .Exento = 0
                            .Gravado = .Total - .Exento
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
            End Try

        End With

    End Function

    '40B PREMIO PUNTUALIDAD '' SOLO AGUINALDO
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When 40B is not captured, its Total is left as found. That can be the amount
                ' copied from 41C, which is then added to PGR1 here as well.
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    '41 Premio Asistencia.
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim mFaltas As Double = mCONCEPTOS("02G").Cap1
                        Dim mIncapacidad As Double = mCONCEPTOS("02G").Cap2
                        Dim mSuspension As Double = mCONCEPTOS("02G").Cap3
                        Dim mVacaciones As Double = mCONCEPTOS("DVAC").Total
                        Dim mFaltaPuntualidad As Double = mCONCEPTOS("02T").Cap1
                        Dim Filtro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                               "and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' " & _
                                               "and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') " & _
                                               "and (tipo='F' or tipo='I' or tipo='S')"

                        Dim dr As DataRow()
                        dr = gdtFALTAS.Select(Filtro)
                        Dim RegistroFaltas As Double = dr.Length

                        ' The cap and day logic mirror concept 40, but the UMA choice reads
                        ' concept 41's AplicaUma.
                        Dim BaseIntegrable As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim BasePuntualidad As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim BaseDias As Double = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total - mCONCEPTOS.Item("DINCAP").Total
                        BaseDias = IIf(BaseDias < 0, 0, BaseDias)

                        Dim MaximoPermitido As Double = BaseIntegrable * BaseDias

                        ' As in concept 40, only a category starting with S gives a 7-day period.
                        Dim DiasPeriodo As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)

                        mCONCEPTO = mCONCEPTOS.Item("41")
                        With mCONCEPTO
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
                                ' The exclusion list for this premium is Trab_p_asis, and a listed
                                ' worker leaves the function with concept 41 unchanged.
                                If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then

                                    Exit Function
                                End If
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Or mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                                    ' The fixed factor reads the same PremioPuntualidadSp and
                                    ' PremioPuntualidadCp parameters as concept 40, so changing
                                    ' them changes both premiums.
                                    Dim BaseFija As Double = IIf(mTRABAJADOR.CategoriaFactor.Trim = "S", gPARAMS02.PremioPuntualidadSp, gPARAMS02.PremioPuntualidadCp)

                                    If mTRABAJADOR.AltaEnPeriodo Then
                                        .Total = ((BaseFija * mTRABAJADOR.SueldoDiario) / DiasPeriodo) * BaseDias
                                    ElseIf mTRABAJADOR.AltaEnPeriodo And mTRABAJADOR.FechaIngreso > mPERIODO.FechaInicial Then
                                        .Total = 0
                                    Else
                                        .Total = (BaseFija * mTRABAJADOR.SueldoDiario) * BaseDias
                                    End If

                                End If

                                ' The same per-day ceiling applies to formula totals and to totals
                                ' carried in for other categories.
                                If .Total >= MaximoPermitido Then
                                    .Total = MaximoPermitido
                                End If

                            End If
                            .Exento = 0
                            .Gravado = .Total - .Exento

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' Cap2 takes precedence over Cap1. An uncaptured 41A is not reset before it is
                    ' added to PGR1.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    '41B
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only Cap1 is read, and an uncaptured 41B keeps its earlier Total.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    '41C
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    ' Cap1 is read as days of daily wage. For example, 2 days at 300 gives 600.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' The same amount is written into 40B with no exempt part. 40B is not added to
                    ' PGR1 here, so the 40B method run afterwards is what adds it when 40B is not
                    ' captured.
                    mCONCEPTOS("40B").Total = .Item("41C").Total '*** SOLO AGUINALDO
                    mCONCEPTOS("40B").Exento = 0
                    mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento
                End If
                ' An uncaptured 41C is neither reset nor copied to 40B, but its existing Total is
                ' still added to PGR1.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
End Class
