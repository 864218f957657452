' Computes a set of payroll perception concepts for one worker and one period. Each method reads
' captured inputs (Capturado, Cap1 to Cap3) from the mCONCEPTOS collection and writes Total,
' Exento and Gravado back into the same keyed items. Shared state is that collection: several
' methods add their gravado or full amount to the PGR1 or PGR2 accumulators with +=, and others
' read DNOM, DPEND, DVIG, DAUS or DIAST, so those day concepts must already hold their values when
' these run. Thresholds come from the global gPARAMS02 parameters. Any exception is shown in a
' message box, and items already assigned keep their new values.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

#Region "Asimilables"
    ''' <summary>
    ''' The captured Cap1 becomes the total of concept 28, and the whole amount is counted as
    ''' gravado and added to PGR1.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPE As CLS_PERIODO = mPERIODO

                ' Resetting first means an uncaptured concept adds 0 to PGR1 instead of a leftover
                ' total.
                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                ' PGR1 is only added to, so each call adds this total again; two calls in one run
                ' count it twice.
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                ' With Exento fixed at 0 the full total is gravado.
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 28, applied to concept 29: the captured Cap1, or 0 when nothing is
    ''' captured, goes fully gravado into PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPE As CLS_PERIODO = mPERIODO

                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 29B: the total is reset, takes Cap1 when captured, and is added
    ''' whole to PGR1 as gravado.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPE As CLS_PERIODO = mPERIODO

                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If

                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike p_29_BONO_, there is no Capturado check and no reset: the first non-zero of Cap1,
    ''' Cap2, Cap3 becomes the total, and if all three are 0 the total keeps its prior value. Both
    ''' methods write concept 29 and add it to PGR1, so running both adds it to PGR1 once per call.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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

    ''' <summary>
    ''' When captured, Cap1 is read as days to multiply by SueldoDiario, Cap2 as a ready amount, and
    ''' with both 0 the total is 0. When not captured, Cap1 times SueldoDiario is used regardless.
    ''' The result is then split against an exempt cap of 30 minimum wages minus what EX30 has
    ''' already accumulated this year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            Dim mTOPE_EXENTO As Double = gPARAMS02.SalarioMinimoZona * 30
            ' Compares the text forms of the two doubles, so a cap and an accumulated amount that
            ' print the same are treated as fully used. Example: cap 3000 and accumulated 3000
            ' give a remaining cap of 0.
            If CStr(mTOPE_EXENTO) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                mTOPE_EXENTO = 0
            Else
                mTOPE_EXENTO -= mANUALES("EX30").AcumuladoAnual
            End If
            ' A used-up or negative remaining cap becomes 0.01, so at least 0.01 is always exempt.
            ' Example: SalarioMinimoZona 100 gives a cap of 3000; accumulated 3200 leaves -200,
            ' which becomes 0.01, so a total of 1200 splits into 0.01 exento and 1199.99 gravado.
            mTOPE_EXENTO = IIf(mTOPE_EXENTO <= 0, 0.01, mTOPE_EXENTO)
            ' Example: remaining cap 500 and total 1200 set EX30 to 500, add 700 to PGR2, and
            ' leave Gravado at 700.
            If mCONCEPTOS.Item("30").Total > mTOPE_EXENTO Then
                mCONCEPTOS.Item("EX30").Total = mTOPE_EXENTO
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mTOPE_EXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' When the total fits under the cap it is all exempt, so the amount added to PGR2
                ' here is 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 either from a captured amount or from the worker's yearly days. Its
    ''' exempt part is capped at 30 minimum wages with no year-to-date subtraction, and it writes
    ''' EX30 but adds nothing to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPE As CLS_PERIODO = mPERIODO
                Dim pCantDiasAguinaldo As Integer
                Dim antiguedad As Integer
                Dim mAgui As Integer
                Dim mDiasMes As Integer
                Dim drRes() As DataRow
                Dim porcentage As Double
                Dim sm7 As Double
                Dim sm30 As Double

                'EXENTO POR EL AGUINALDO (S.M. ZONA) X 30 DÍAS
                sm7 = gPARAMS02.SalarioMinimoZona
                sm30 = sm7 * 30

                ' The day count of the month the period starts in is used only in the extra-day
                ' test below.
                mDiasMes = DateTime.DaysInMonth(Year(mPE.FechaInicial), Month(mPE.FechaInicial))

                If mCONCEPTOS.Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    ' A total exactly equal to sm30 takes the else branch, which also gives Exento
                    ' sm30 and Gravado 0.
                    If sm30 > .Item("30").Total Then 'EL TOTAL ES MENOR AL SALARIO MINIMO
                        mCONCEPTOS.Item("30").Exento = .Item("30").Total
                        mCONCEPTOS.Item("30").Gravado = 0
                    Else
                        mCONCEPTOS.Item("30").Exento = sm30
                        mCONCEPTOS.Item("30").Gravado = .Item("30").Total - (sm30)
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    mAgui = 0
                    ' One extra day is added only when all of these hold: the month has 31 days,
                    ' Categoria starts with Q, the period is a month end, the worker type starts
                    ' with C, and PagoConfianza is on.
                    If mDiasMes = 31 And Mid(mPE.Categoria, 1, 1) = "Q" And mPE.IsMesFin And Mid(mTR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        mAgui = 1
                    End If

                    ' Completed years of service; the +1 makes the first year 1.
                    antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' Both filter values are compared as quoted strings, and only the first
                    ' matching row is used. If no row matches, porcentage stays 0 and the computed
                    ' total is 0.
                    drRes = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                    If drRes.Length > 0 Then
                        pCantDiasAguinaldo = CInt(drRes(0)("dias_aguinaldo"))
                        ' Days per year turned into a daily rate. Example: 15 days gives 15/365,
                        ' about 0.0411.
                        porcentage = pCantDiasAguinaldo / 365
                    End If

                    ' Cap1 is overwritten with the computed rate, so after this call it no longer
                    ' holds a captured input.
                    .Item("30").Cap1 = porcentage
                    ' Example: rate 15/365, DNOM 15, DPEND 0, the extra day 1, and SueldoDiario
                    ' 365 give 15/365 × 16 × 365 = 240.
                    .Item("30").Total = porcentage * (.Item("DNOM").Total + .Item("DPEND").Total + mAgui) * mTR.SueldoDiario

                    If sm30 > .Item("30").Total Then 'EL TOTAL ES MENOR AL SALARIO MINIMO
                        mCONCEPTOS.Item("30").Exento = .Item("30").Total
                        mCONCEPTOS.Item("30").Gravado = 0
                    Else
                        mCONCEPTOS.Item("30").Exento = sm30
                        mCONCEPTOS.Item("30").Gravado = .Item("30").Total - (sm30)
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first non-zero of Cap1, Cap2, Cap3 is the total, or 0 if all are zero.
    ''' When not captured, the existing total is kept. The exempt limit is 15 times
    ''' GetSalarioMinimo_ for this worker and period, and only the excess goes to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPE As CLS_PERIODO = mPERIODO
                Dim sm15 As Double

                If .Item("31").Capturado Then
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

                sm15 = GetSalarioMinimo_(mTR, mPE) * 15

                ' Example: a minimum of 100 gives sm15 1500; a total of 2000 sets EX31 to 1500 and
                ' adds 500 to PGR2, while a total of 1000 is all exempt and adds 0.
                If .Item("31").Total > sm15 Then
                    .Item("EX31").Total = sm15
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = sm15
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture the total is not reset and keeps its prior value. The full total is
    ''' gravado and added to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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

    ''' <summary>
    ''' Captured Cap1 takes priority over Cap2. An uncaptured concept keeps its prior total. The
    ''' whole amount goes to PGR2 rather than PGR1 and is fully gravado.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value is the first non-zero of Cap1 to Cap3. Otherwise the amount depends on
    ''' whether CategoriaFactor is "C": a Cp/Sp factor times SalarioMinimoDf per worked day (DVIG
    ''' minus DAUS), or a fixed Cc amount, or Sc spread as Sc/15 per worked day. Non-captured
    ''' results are capped at SalarioMinimoDf × DNOM, and nothing is added to PGR1 or PGR2 here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim sm1 As Double = gPARAMS02.SalarioMinimoDf
            Dim sm2 As Double = gPARAMS02.SalarioMinimoZona
            Dim DNom As Double = mCONCEPTOS("DNOM").Total

            Dim sm1_DNom As Double = sm1 * DNom


            With mCONCEPTOS.Item("40")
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
                    ' If neither parameter for the category is positive, no branch assigns, and
                    ' the prior total carries on into the cap check.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = sm1 * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc

                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = sm1 * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Example: Sc 150, DVIG 15 and DAUS 2 give 10 per day × 13 days = 130.
                            .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' Example: SalarioMinimoDf 100 and DNOM 15 cap the premium at 1500, so a
                    ' computed 1600 becomes 1500. Captured amounts skip this cap.
                    If .Total >= sm1_DNom Then
                        .Total = sm1_DNom
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value uses Cap1. Otherwise fixed amounts are chosen by ClaveCompania and by the
    ''' leading characters of ClavePuesto, and a later matching check overwrites an earlier one.
    ''' Workers matching no rule keep their prior total. The result goes fully gravado into PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absent days beyond DIAST, floored at 0. Any positive value cancels the
                    ' company 001 amounts below.
                    Dim at_ausentismos As Double = (.Item("DAUS").Total - .Item("DIAST").Total)
                    at_ausentismos = IIf(at_ausentismos < 0, 0, at_ausentismos)

                    If mTR.ClaveCompania.Trim = "001" And Mid(mTR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If mTR.ClaveCompania.Trim = "001" And Mid(mTR.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    If mTR.ClaveCompania.Trim = "001" And Mid(mTR.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' This check must run after the amount assignments, because it zeroes them
                    ' when there are absences.
                    If mTR.ClaveCompania.Trim = "001" And (Mid(mTR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTR.ClavePuesto.Trim, 1, 3) = "187") Then
                        If at_ausentismos > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If

                    ' This amount is set after the absence check, so absences do not cancel it.
                    If mTR.ClaveCompania.Trim = "005" And mTR.ClaveSucursal.Trim = "012" And Mid(mTR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad with the Asistencia parameters, the same Cap1 to Cap3
    ''' priority, and the same SalarioMinimoDf × DNOM cap on non-captured results. For a non-"C"
    ''' category it tries the per-day Sc amount before the Sp factor, the reverse of the puntualidad
    ''' order.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim sm1 As Double = gPARAMS02.SalarioMinimoDf
            Dim sm2 As Double = gPARAMS02.SalarioMinimoZona
            Dim DNom As Double = mCONCEPTOS("DNOM").Total
            Dim sm1_DNom As Double = sm1 * DNom


            With mCONCEPTOS.Item("41")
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
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = sm1 * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            ' Example: Sc 300, DVIG 15 and DAUS 0 give 20 per day × 15 = 300.
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = sm1 * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    If .Total >= sm1_DNom Then
                        .Total = sm1_DNom
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value prefers Cap2 over Cap1; uncaptured totals keep their prior value. For
    ''' company 012 at month end, fixed amounts are added on top according to characters 5 to 7 of
    ''' ClavePuesto, including on top of a captured total. The final value is copied to 53E and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPE As CLS_PERIODO = mPERIODO
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                If mTR.ClaveCompania.Trim = "012" And mPE.IsMesFin Then
                    ' Mid is 1-based, so these compare the three characters starting at position
                    ' 5. Each group adds with +=, and the code lists are disjoint, so only one
                    ' addition applies.
                    If Mid(mTR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is assigned rather than accumulated, so it ends equal to the final 41A
                ' total, including any month-end addition.
                .Item("53E").Total = .Item("41A").Total

                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class

End Namespace
