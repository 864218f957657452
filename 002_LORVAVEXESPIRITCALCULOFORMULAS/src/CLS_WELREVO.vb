' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' a concept collection keyed by codes such as "01", "10" or "14". Each public method fills an
' entry's Total, Exento and Gravado, either from its captured values (Capturado, Cap1 to Cap3) or
' from other entries and the worker's SueldoDiario. It then adds the Gravado part to the running
' "PGR1" entry and, where there is an exempt part, to "EXEN". The overtime method first folds the
' extra-time records into one item, then hands hours and days to private helpers that each return
' an array of amount, exempt part and taxed part. PGR1 and EXEN are added to rather than set, so
' each method must run once per calculation, and entries read from others (DVIG, DPXP, DPEND) must
' already hold their values. Results travel only through the collection; the public functions set
' no return value.
Option Explicit On

Imports System.Windows.Forms

Partial Public Class CLS_WELREVO : Implements I_FORMULARIO

    ''' <summary>
    ''' Base salary as concept "01". When captured, a nonzero Cap1 is a day count: it also
    ''' overwrites DVIG's Total and is multiplied by SueldoDiario. Failing that, a nonzero Cap2 is
    ''' taken as the amount itself, and with both zero the Total is 0. When not captured, DVIG's
    ''' Total supplies the count and is copied into Cap1. Example: SueldoDiario 300 and a captured
    ''' Cap1 of 7 give DVIG 7 and Total 2100, all of it Gravado and added to PGR1.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                    End If
                    ' Exento is forced to 0, so Gravado equals Total, and this concept never adds
                    ' to EXEN.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    With .Item("PGR1")
                        .Total = .Total + mCONCEPTOS.Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' Any exception is shown with the method name and then swallowed, so the caller
            ' carries on with whatever entries were already changed before the failure.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02P". A captured nonzero Cap1 is used as the amount itself, not multiplied, and a
    ''' captured zero gives 0. Without a capture, DPXP's Total is copied to Cap1 and multiplied by
    ''' SueldoDiario. For example, 3 from DPXP at SueldoDiario 300 gives 900. Exento is 0, so
    ''' Gravado equals Total.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "03" takes the first nonzero of Cap1, Cap2 and Cap3, in that order, without checking
    ''' Capturado. If all three are zero, the Total is left as it was rather than reset, and that
    ''' earlier value is still added to PGR1.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 is increased before Exento and Gravado are set; the order has no effect
                ' because only Total is read.
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("03").Total
                End With
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "04": a captured nonzero Cap1 is multiplied by the CuartosExtras value of gPARAMS02,
    ''' so Cap1 2 with CuartosExtras 150 gives 300. In every other case Total keeps its earlier
    ''' value, which is still added to PGR1 and left fully in Gravado.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Cuartos Extra 
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("04").Total
                End With
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "04A": when captured, Cap1 becomes the Total as is, even when it is zero. When not
    ''' captured, the earlier Total stays. Either way that Total goes into PGR1 with Exento 0.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Bonificación
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("04A").Total
                End With
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "05" is priced from a day count held in DPEND, multiplied by SueldoDiario. A
    ''' captured nonzero DPEND Cap1 wins, while a captured zero changes nothing. Without a capture,
    ''' days are computed only for a worker with PercPeriodoAnt of 0 whose last movement is "A" or
    ''' "R" and falls inside the previous period. If no branch applies, the existing "05" Total is
    ''' still added to PGR1.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado Then
                    'SE CALCULA CON LAS CANTIDADES CAPTURADAS
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then

                    ' Both bounds of the previous period are inclusive, so a movement on its first
                    ' or last day qualifies.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                        ' DateInterval.DayOfYear makes DateDiff count days from the movement date
                        ' to the start of the current period. Example: a movement on the 10th and
                        ' a period starting the 16th of the same month give 6 days, so at
                        ' SueldoDiario 300 the Total of "05" is 1800.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                        .Item("05").Cap1 = .Item("DPEND").Total

                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If

                End If
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("05").Total
                End With
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "06" uses the same first-nonzero rule over Cap1, Cap2 and Cap3 as "03". An all-zero
    ''' capture leaves Total unchanged, and the whole Total is Gravado and added to PGR1.
    ''' </summary>
    Public Function p_06_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("06").Total
                End With
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concepts "10" and "11" (hours) and "17" and "18" (days) from the extra-time records
    ''' rather than from captured amounts, except that a captured "11" Cap1 can replace the computed
    ''' triple hours. Each entry's Total, Exento and Gravado come from a helper array of amount,
    ''' exempt part and taxed part. Taxed parts go to PGR1; exempt parts go to EX10, EX17 and EX18
    ''' and finally to EXEN. The method is Overridable, so a derived class can replace the whole
    ''' rule.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'Hrs Extra Dobles
        'Hrs Extra Triples
        '18 DESCANSOS
        '17 FESTIVOS
        '22 DOMINGOS
        If mCONCEPTOSHrs Is Nothing Then
            ' With no extra-time collection the method returns before any concept is reset, so
            ' earlier values of "10" and "11" remain as they were.
            Exit Function
        End If
        Try
            With mCONCEPTOS
                ' Cap1 and Total are zeroed because the branches below add to them with +=;
                ' without this, a second run would double them.
                .Item("10").Cap1 = 0
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                Dim nCap11 As Double = 0
                ' A captured triple-hour count must be read before "11" Cap1 is cleared on the
                ' next line. It later overrides the computed triple hours, but only in the
                ' current-week branch.
                If .Item("11").Capturado Then nCap11 = .Item("11").Cap1
                .Item("11").Cap1 = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0


                ' mITEM merges all records into one. The Descanso, Festivo and HorasExtra figures
                ' are summed, ClavePeriodo and Semana end as the last record's values, and Total
                ' counts the records whose Semana differs from the record before them.
                Dim mITEM As New CLS_TIEMPoEXTRA
                For Each KEY As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    Dim mTIEMPo As CLS_TIEMPoEXTRA = KEY
                    With mITEM
                        '----------------- DESCANSO 
                        .DescansoActuales += mTIEMPo.DescansoActuales
                        .DescansoAnteriores += mTIEMPo.DescansoAnteriores
                        .DescansoTotal += mTIEMPo.DescansoTotal
                        '-----------------FESTIVOS 

                        .FestivoActual += mTIEMPo.FestivoActual
                        .FestivoAnteriores += mTIEMPo.FestivoAnteriores
                        .FestivoTotal += mTIEMPo.FestivoTotal
                        '-----------------Horas Extras

                        .HorasExtraActuales += mTIEMPo.HorasExtraActuales
                        .HorasExtraAnteriores += mTIEMPo.HorasExtraAnteriores
                        .HorasExtraTotales += mTIEMPo.HorasExtraTotales

                        .ClavePeriodo = mTIEMPo.ClavePeriodo
                        ';************ SEMANAS NO TRUNCAS

                        .Total += IIf(Not .Semana = mTIEMPo.Semana, 1, 0) 'NO TRUNCA
                        .Semana = mTIEMPo.Semana

                        ' Setting the local reference to Nothing leaves the item in mCONCEPTOSHrs
                        ' untouched.
                        mTIEMPo = Nothing
                    End With
                Next

                '------------------------------------------------------------
                'PROCESO DE  TIEMPOS EXTRAS

                Dim mMonto As Double = 0
                ' 18 is the number of hours paid at double rate before the remainder is paid at
                ' triple rate. mExentos becomes 2 when at least one week change was counted and 1
                ' otherwise; the helpers multiply their exempt cap by it.
                Dim mLimite As Integer = 18, mExentos As Double
                mExentos = CDbl(IIf(mITEM.Total > 0, 2, 1))
                Dim mGRAV10() As Double
                With mITEM
                    ' Total is cleared only after its week count has been turned into mExentos.
                    .Total = 0
                    ' When IsSemanaTrunca is false, the current-period fields (HorasExtraActuales,
                    ' FestivoActual, DescansoActuales) are paid. Otherwise the previous-period
                    ' fields ending in Anteriores are paid.
                    If Not .IsSemanaTrunca Then
                        'HORAS ESTRA ACTUALES-------------------------------------------------------
                        If .HorasExtraActuales > mLimite Then
                            Dim lHrs As Double = mLimite
                            mGRAV10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, lHrs, 0, mExentos)
                            With mCONCEPTOS
                                .Item("10").Cap1 += lHrs
                                .Item("10").Total += mGRAV10(0)
                                .Item("EX10").Total += mGRAV10(1)
                                .Item("PGR1").Total += mGRAV10(2)
                                .Item("10").Exento += mGRAV10(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End With
                            lHrs = .HorasExtraActuales - mLimite
                            If Not nCap11 = 0 Then
                                lHrs = nCap11
                            End If
                            Dim mGRAV11() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, lHrs)
                            With mCONCEPTOS
                                .Item("11").Cap1 += lHrs
                                .Item("11").Total += mGRAV11(0)
                                .Item("PGR1").Total += mGRAV11(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End With
                        Else
                            ' Up to 18 hours, all hours go to double time; triple hours appear in
                            ' this case only when nCap11 was captured.
                            Dim lHrs As Double = .HorasExtraActuales
                            mGRAV10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, lHrs, 0, mExentos)
                            With mCONCEPTOS
                                .Item("10").Cap1 += lHrs
                                .Item("10").Total += mGRAV10(0)
                                .Item("EX10").Total += mGRAV10(1)
                                .Item("PGR1").Total += mGRAV10(2)
                                .Item("10").Exento += mGRAV10(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End With
                            If Not nCap11 = 0 Then
                                lHrs = nCap11
                                Dim mGRAV11() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, lHrs)
                                With mCONCEPTOS
                                    .Item("11").Cap1 += lHrs
                                    .Item("11").Total += mGRAV11(0)
                                    .Item("PGR1").Total += mGRAV11(2)
                                    .Item("11").Exento = 0
                                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                End With
                            End If
                        End If
                        '17 FESTIVOS////////////////////////////////////////////////////////////////
                        Dim lDIAS17 As Double = .FestivoActual
                        ' Either branch above has set mGRAV10 by this point. SUB_FESTIVO_ replaces
                        ' the multiplier with its own day-based count, so the mExentos passed here
                        ' does not change the holiday result.
                        Dim mGRAV17() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, lDIAS17, mGRAV10(1), mExentos)
                        With mCONCEPTOS
                            .Item("17").Cap1 += lDIAS17
                            .Item("17").Total += mGRAV17(0)
                            .Item("EX17").Total += mGRAV17(1)
                            .Item("PGR1").Total += mGRAV17(2)
                            .Item("17").Exento += mGRAV17(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End With
                        '18 DESCANSO//////////////////////////////////////////////////////////////////
                        Dim lDIAS18 As Double = .DescansoActuales
                        ' Rest days use the same mExentos multiplier as the double hours. Each
                        ' concept therefore gets its own cap rather than sharing one.
                        Dim mGRAV18() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, lDIAS18, mGRAV10(1) + mGRAV17(1), mExentos)
                        With mCONCEPTOS
                            .Item("18").Cap1 += lDIAS18
                            .Item("18").Total += mGRAV18(0)
                            .Item("EX18").Total += mGRAV18(1)
                            .Item("PGR1").Total += mGRAV18(2)
                            .Item("18").Exento += mGRAV18(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End With

                        'HORAS ESTRA ANTERIORES-------------------------------------------------------
                    Else

                        ' Previous-period hours follow the same 18-hour split, but here the excess
                        ' always goes to triple hours and nCap11 is not applied.
                        If .HorasExtraAnteriores > mLimite Then
                            Dim lHrs As Double = mLimite
                            mGRAV10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, lHrs, 0, mExentos)
                            Dim mMonto10 As Double = mGRAV10(0)
                            Dim mExentos10 As Double = mGRAV10(1)
                            Dim mGravado10 As Double = mGRAV10(2)
                            ' The double-hour helper runs twice with the same hours; only the
                            ' second result is posted, while the first call's parts stay in
                            ' locals.
                            mGRAV10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, lHrs, mExentos10, mExentos)
                            With mCONCEPTOS
                                .Item("10").Cap1 += lHrs
                                .Item("10").Total += mGRAV10(0)
                                .Item("EX10").Total += mGRAV10(1)
                                .Item("PGR1").Total += mGRAV10(2)
                                .Item("10").Exento += mGRAV10(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End With
                            ' Example: 20 previous hours give 18 double hours and 2 triple hours,
                            ' each triple hour priced at SueldoDiario / 8 * 3.
                            lHrs = .HorasExtraAnteriores - mLimite
                            Dim mGRAV11() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, lHrs)
                            Dim mMonto11 As Double = mGRAV11(0)
                            Dim mExentos11 As Double = mGRAV11(1)
                            Dim mGravado11 As Double = mGRAV11(2)
                            With mCONCEPTOS
                                .Item("11").Cap1 += lHrs
                                .Item("11").Total += mMonto11
                                .Item("PGR1").Total += mGravado11
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End With
                        Else
                            ' At 18 previous hours or fewer, everything is double time and this
                            ' case posts no triple hours.
                            Dim lHRS10 As Double = .HorasExtraAnteriores
                            mGRAV10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, lHRS10, 0, mExentos)
                            Dim mMonto10 As Double = mGRAV10(0)
                            Dim mExentos10 As Double = mGRAV10(1)
                            Dim mGravado10 As Double = mGRAV10(2)
                            mGRAV10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, lHRS10, mExentos10, mExentos)
                            With mCONCEPTOS
                                .Item("10").Cap1 += lHRS10
                                .Item("10").Total += mGRAV10(0)
                                .Item("EX10").Total += mGRAV10(1)
                                .Item("PGR1").Total += mGRAV10(2)
                                .Item("10").Exento += mGRAV10(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End With
                        End If
                        '17 DIAS DE FESTIVO ANTERIORES----------------------------------------------
                        Dim lDIAS17 As Double = .FestivoAnteriores

                        Dim mGRAV17() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, lDIAS17, mGRAV10(1), mExentos)
                        Dim mMonto17 As Double = mGRAV17(0)
                        Dim mExentos17 As Double = mGRAV17(1)
                        Dim mGravado17 As Double = mGRAV17(2)
                        ' As with the double hours, SUB_FESTIVO_ runs twice and only the second
                        ' result is posted to "17" and EX17.
                        mGRAV17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, lDIAS17, mMonto17, mExentos)
                        With mCONCEPTOS
                            .Item("17").Cap1 += lDIAS17
                            .Item("17").Total += mGRAV17(0)
                            .Item("EX17").Total += mGRAV17(1)
                            .Item("PGR1").Total += mGRAV17(2)
                            .Item("17").Exento += mGRAV17(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End With
                        '18 DESCANSO//////////////////////////////////////////////////////////////////
                        Dim lDIAS18 As Double = .DescansoAnteriores
                        Dim mGRAV18() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, lDIAS18, mGRAV10(1) + mGRAV17(1), mExentos)
                        Dim mMonto18 As Double = mGRAV18(0)
                        Dim mExentos18 As Double = mGRAV18(1)
                        Dim mGravado18 As Double = mGRAV18(2)
                        ' The second SUB_DESCANSO_ result is the one posted to "18", EX18 and
                        ' PGR1.
                        mGRAV18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, lDIAS18, mMonto18, mExentos)
                        With mCONCEPTOS
                            .Item("18").Cap1 += lDIAS18
                            .Item("18").Total += mGRAV18(0)
                            .Item("EX18").Total += mGRAV18(1)
                            .Item("PGR1").Total += mGRAV18(2)
                            .Item("18").Exento += mGRAV18(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End With
                    End If
                    ' EXEN gathers the exempt totals of the three concepts. This runs in both
                    ' cases, after every helper has posted its parts.
                    mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX10").Total
                    mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX17").Total
                    mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX18").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Triple-time price: SueldoDiario / 8 per hour, times 3. For example, SueldoDiario 400 and 4
    ''' hours give 50 * 3 * 4 = 600. Slot 1 stays 0 and slot 2 repeats the amount, so all of it is
    ''' taxed. Zero or negative hours return an all-zero array of four slots (0 to 3). After an
    ''' exception the message is shown and Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim retorno(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    retorno(0) = (.SueldoDiario / 8) * 3 * Horas
                    retorno(2) = retorno(0)

                    retorno(2) = retorno(0)
                End If
                Return retorno
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-time price and its exempt split. The amount is SueldoDiario / 8 * 2 * Horas, and the
    ''' cap is 5 times the GetSalarioMinimo_ value times nExentos. At or below that value, the whole
    ''' amount is exempt and slot 2 stays 0. Above it, half is exempt up to the cap and the rest is
    ''' taxed. Example with a value of 200 and nExentos 1 (cap 1000): SueldoDiario 600 and 18 hours
    ''' give 2700, and half (1350) exceeds the cap, so 1000 is exempt and 1700 taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim retorno(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SMD_Zona As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim mExentos As Double = SMD_Zona * 5 * nExentos
                    retorno(0) = (.SueldoDiario / 8) * 2 * Horas
                    If .SueldoDiario <= SMD_Zona Then
                        retorno(1) = retorno(0)
                    Else
                        If retorno(0) / 2 <= mExentos Then
                            retorno(1) = retorno(0) / 2
                            retorno(2) = retorno(0) / 2
                        Else
                            retorno(1) = mExentos
                            retorno(2) = retorno(0) - mExentos
                        End If
                    End If
                End If
                Return retorno
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day price: SueldoDiario * 2 per day, with the same exempt rule as double time using the
    ''' caller's nExentos. Example: SueldoDiario 400, one day, value 200 and nExentos 1 give an
    ''' amount of 800. Half of it (400) is within the cap of 1000, so 400 is exempt and 400 taxed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim retorno(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SMD_Zona As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim mExentos As Double = SMD_Zona * 5 * nExentos
                    retorno(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= SMD_Zona Then
                        retorno(1) = retorno(0)
                    Else
                        If retorno(0) / 2 <= mExentos Then
                            retorno(1) = retorno(0) / 2
                            retorno(2) = retorno(0) / 2
                        Else
                            retorno(1) = mExentos
                            retorno(2) = retorno(0) - mExentos
                        End If
                    End If
                End If
                Return retorno
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday price: SueldoDiario * 2 per day with the same exempt split, but the nExentos passed
    ''' in is replaced by the day count rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim retorno(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SMD_Zona As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds Dias up to a whole number: 1.5 gives 2 and 2 stays 2, so each started
                    ' day adds another cap of 5 times the GetSalarioMinimo_ value.
                    nExentos = IIf((Dias - Decimal.Truncate(CDec(Dias))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    Dim mExentos As Double = SMD_Zona * 5 * nExentos
                    retorno(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= SMD_Zona Then
                        retorno(1) = retorno(0)
                    Else
                        If retorno(0) / 2 <= mExentos Then
                            retorno(1) = retorno(0) / 2
                            retorno(2) = retorno(0) / 2
                        Else
                            retorno(1) = mExentos
                            retorno(2) = retorno(0) - mExentos
                        End If
                    End If
                End If
                Return retorno
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "12" follows the first-nonzero rule over Cap1, Cap2 and Cap3. With all three zero
    ''' the earlier Total stays and is still added to PGR1 as fully Gravado.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("12").Total
                End With
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "13" uses the same first-nonzero rule; an all-zero capture keeps the previous Total,
    ''' which still flows into PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("13").Total
                End With
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "13A" uses the same first-nonzero rule over its three captures, with Exento 0 and
    ''' the whole Total added to PGR1.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("13A").Total
                End With
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept "14" splits its capture: Cap1 is the Gravado part and Cap2 the Exento part, and
    ''' Total is their sum. Both locals start at 0, so empty captures give a Total of 0. Example:
    ''' Cap1 1000 and Cap2 500 give Total 1500, add 1000 to PGR1 and add 500 to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mGRAVADO As Double, mEXENTO As Double
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    mGRAVADO = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    mEXENTO = .Item("14").Cap2
                End If
                .Item("14").Total = mGRAVADO + mEXENTO
                .Item("PGR1").Total = .Item("PGR1").Total + mGRAVADO
                .Item("EXEN").Total = .Item("EXEN").Total + mEXENTO
                .Item("14").Exento = mEXENTO
                .Item("14").Gravado = mGRAVADO
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
End Class
