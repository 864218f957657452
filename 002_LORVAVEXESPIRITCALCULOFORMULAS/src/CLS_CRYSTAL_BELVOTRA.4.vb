' Computes a group of payroll earning concepts for one worker and one period. Every method reads
' and writes entries of the shared concept collection by key. Each method sets a concept's Total
' either from captured values (Cap1..Cap3) or from a formula over day counts, daily salary and the
' global gPARAMS02 parameters, then splits it into Exento and Gravado. Several methods also add
' the amount, or only its taxable excess, into the running totals PGR1 or PGR2, so running one
' twice on the same collection adds twice. Exempt parts of concepts 30 and 31 are copied into EX30
' and EX31. Errors are caught per method and shown in a message box, leaving the collection as far
' as the method got.
Imports Espirit.Visual
Imports System.Math
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CRYSTAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_BUSSINES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_CALCULO_ISR
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_CALCULO_IMSS

Partial Public Class CLS_CRYSTAL_BELVOTRA

#Region "PERCEPCIONES"


    ''' <summary>
    ''' Total is cleared first so an uncaptured 27E ends at zero instead of keeping an earlier
    ''' value. The whole amount goes into PGR1 and is fully taxable, since Exento is fixed at 0.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim lPERIODO As CLS_PERIODO = mPERIODO

                .Item("27E").Total = 0

                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                .Item("PGR1").Total += .Item("27E").Total

                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 27E for concept 28: reset, take Cap1 only when captured, add to PGR1, all
    ''' taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim lPERIODO As CLS_PERIODO = mPERIODO

                .Item("28").Total = 0

                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes concept 29 like 27E but adds nothing to PGR1. p_29_OTRAS_PERCEPCIONES_ also writes
    ''' concept 29, and whichever runs last sets its Total, Exento and Gravado.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim lPERIODO As CLS_PERIODO = mPERIODO

                .Item("29").Total = 0

                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 27E for concept 29B, including the addition to PGR1.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim lPERIODO As CLS_PERIODO = mPERIODO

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
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. Total is not reset,
    ''' so when all three are zero it keeps whatever concept 29 held before, and that value is still
    ''' added to PGR1.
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
    ''' When captured, Cap1 is a number of days multiplied by SueldoDiario, and Cap2 is used as an
    ''' amount only when Cap1 is zero. Example: Cap1 15 and SueldoDiario 200 give 3000.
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
                ' When not captured, Cap1 is still read as days, so a zero Cap1 gives a zero
                ' Total.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The remaining exemption is 30 zone minimum wages less what EX30 has accumulated this
            ' year. Example: a minimum of 100 with 1000 already accumulated leaves 2000.
            Dim mSalMinDisc As Double = gPARAMS02.SalarioMinimoZona * 30
            ' The comparison is made on the string forms of both Doubles, so a match means they
            ' print the same. That case leaves zero remaining exemption.
            If CStr(mSalMinDisc) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mSalMinDisc = 0
            Else
                mSalMinDisc -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' A zero or negative remainder becomes 0.01, so once the yearly exemption is used up
            ' each later payment still gets 0.01 exempt.
            mSalMinDisc = IIf(mSalMinDisc <= 0, 0.01, mSalMinDisc)

            ' Above the remainder, only the remainder is exempt and the excess goes to PGR2.
            ' Example: a remainder of 2000 and a Total of 3000 put 2000 in EX30 and Exento, and
            ' 1000 in Gravado and PGR2.
            If mCONCEPTOS.Item("30").Total > mSalMinDisc Then
                mCONCEPTOS.Item("EX30").Total = mSalMinDisc
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mSalMinDisc
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' At or below the remainder the whole amount is exempt, so PGR2 gains zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, a captured Cap1 is read as an amount, not days. The uncaptured case
    ''' derives the amount from a table keyed by worker type and seniority.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO

                'DETERMINACION DE LOS MONTOS EXENTOS DE ISR
                Dim lSalMinDf As Double = gPARAMS02.SalarioMinimoZona
                ' This exemption is 30 zone minimum wages less the EX30 amounts already exempted
                ' this year. Nothing is added to a gross total here.
                Dim lExentoISR As Double = Max(lSalMinDf * 30 - mANUALES.Item("EX30").AcumuladoAnual, 0)

                ' The day count of the month of FechaInicial, used only to test for a 31-day
                ' month.
                Dim lDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1

                    ' ---------------------------------------------------
                    ' DETERMINACION MONTO EXENTO 
                    ' ---------------------------------------------------
                    If lExentoISR > .Item("30").Total Then
                        ' The remaining exemption covers the whole payment. When it exactly equals
                        ' Total, the else branch gives the same split.
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = lExentoISR
                        .Item("30").Gravado = .Item("30").Total - lExentoISR
                    End If

                    .Item("EX30").Total = .Item("30").Exento

                Else

                    Dim lDiasBono As Integer = 0

                    ' One extra day is added only when all of these hold: a 31-day month, a period
                    ' category starting with Q, a period marked IsMesFin, a worker type starting
                    ' with C, and PagoConfianza set. And evaluates every operand; it does not
                    ' short-circuit.
                    If lDiasMes = 31 And Mid(mPERIODO_.Categoria, 1, 1) = "Q" And mPERIODO_.IsMesFin And Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        lDiasBono = 1
                    End If

                    ' Seniority counts completed years. Hired in December with a period ending the
                    ' next January gives 0, so lAntiguedad is 1. The +1 makes the first year 1, to
                    ' match the antiguedad column.
                    Dim lAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


                    ' Selects rows by worker type and seniority, with antiguedad compared as text
                    ' such as '3'. Only the first matching row is used.
                    Dim lDias As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntiguedad & "'")
                    Dim lDiasPagoAnuales As Integer
                    Dim lFactorProporcional As Double
                    ' With no matching row the factor stays 0, so Total becomes 0 and the exempt
                    ' split gives zero for both parts.
                    If lDias.Length > 0 Then
                        lDiasPagoAnuales = lDias(0).Item("dias_aguinaldo")
                        lFactorProporcional = lDiasPagoAnuales / 365
                    End If

                    ' Cap1 is overwritten with the factor, so after this call it no longer holds a
                    ' captured value for concept 30.
                    .Item("30").Cap1 = lFactorProporcional

                    ' Example: dias_aguinaldo 15 gives a factor of 15/365. With DNOM 15, DPEND 0,
                    ' one bonus day and SueldoDiario 365, Total is 15/365 × 16 × 365 = 240.
                    .Item("30").Total = lFactorProporcional * (.Item("DNOM").Total + .Item("DPEND").Total + lDiasBono) * mTRABAJADOR_.SueldoDiario

                    ' ---------------------------------------------------
                    ' DETERMINACION MONTO EXENTO 
                    ' ---------------------------------------------------
                    If lExentoISR > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = lExentoISR
                        .Item("30").Gravado = .Item("30").Total - lExentoISR
                    End If

                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Total is the first nonzero of Cap1..Cap3, or 0. When not captured, Total
    ''' keeps the value it had before the call and is still split against the exemption.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO

                '*****************************************************************************************
                '***           DETERMINACION DE LOS MONTOS EXENTOS DE ISR
                '*****************************************************************************************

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


                ' The exempt cap is 15 times the value GetSalarioMinimo_ returns for this worker
                ' and period. A return of 100 gives 1500.
                Dim mExentoISR As Double = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_) * 15


                ' Example: a Total of 2000 against a 1500 cap puts 1500 in EX31 and Exento, 500 in
                ' Gravado, and adds 500 to PGR2. At or below the cap everything is exempt and PGR2
                ' gains zero.
                If .Item("31").Total > mExentoISR Then

                    .Item("EX31").Total = mExentoISR
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mExentoISR
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else

                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' An uncaptured 31A keeps its previous Total, which is still added to PGR1. The amount is
    ''' fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Total is Cap1, else Cap2, else 0; when not captured, the previous Total is
    ''' kept. The whole amount goes to PGR2 rather than PGR1, and none of it is exempt.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("32B").Capturado Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If

                End If

                .Item("PGR2").Total += .Item("32B").Total

                .Item("32B").Exento = 0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function


    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim lSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            Dim lSalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona

            With mTRABAJADOR

                'DIAS PAGADOS
                Dim lDiasPagados As Double = mCONCEPTOS.Item("DNOM").Total 'dias ordinarios + dias de relevo ( 1 er domingo )
                ' Ceiling for the computed premium: SalarioMinimoDf times paid days (DNOM).
                ' Example: 100 × 15 = 1500.
                Dim lSumarioSueldoMinimo As Double = lSalarioMinimoDf * lDiasPagados

                With mCONCEPTOS.Item("40")

                    ' Captured values bypass both the formula and the ceiling below.
                    If .Capturado Then

                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else .Total = 0
                        End If

                    Else

                        'A) DETERMINA EL MONTO PROPORCIONAL
                        '************************************************************************************'
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' For factor C, a positive Cp is a per-day rate on SalarioMinimoDf
                            ' over days in force less absences plus pending days. Otherwise a
                            ' positive Cc is used as a fixed amount. Example: minimum 100, Cp 0.1,
                            ' DVIG 15, DAUS 2 and DPEND 0 give 100 × 0.1 × 13 = 130.
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = lSalarioMinimoDf * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            ' Other factors work like C with Sp as the rate. Sc is divided by 15
                            ' and multiplied by the same day count, so Sc 300 over 13 days gives
                            ' 260. If no parameter is positive, Total keeps its previous value.
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = lSalarioMinimoDf * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If
                        End If
                        ' The computed premium is limited to the ceiling; in the example 130 stays
                        ' below 1500. Concept 40 is fully taxable and is not added to PGR1.
                        If .Total >= lSumarioSueldoMinimo Then .Total = lSumarioSueldoMinimo
                        '************************************************************************************'

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else

                    ' CALCULA LOS DIAS DE AUSENCIA, AJUSTA A 0 SI EL CONTEO SE VUELVE NEGATIVO
                    '----------------------------------------------------------------------------------------
                    Dim mDiasAusentes As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    ' Absence days are taken net of DIAST and clamped, so a larger DIAST never
                    ' gives a negative count.
                    mDiasAusentes = IIf(mDiasAusentes < 0, 0, mDiasAusentes)


                    ' PUESTO 188
                    If mTRABAJADOR_.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR_.ClavePuesto.Trim, 1, 3) = "188" Then
                        ' Fixed amounts are chosen by company key and the leading digits of the
                        ' position key. At most one of these three tests matches, since a key
                        ' starting with 188 or 187 cannot start with 32.
                        .Item("40B").Total = 300
                    End If

                    ' PUESTO 187
                    If mTRABAJADOR_.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR_.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    ' PUESTO 32
                    If mTRABAJADOR_.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR_.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    'si tuvo ausencia se deja en $ 0
                    If mTRABAJADOR_.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR_.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR_.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR_.ClavePuesto.Trim, 1, 3) = "187") Then
                        ' For these company-001 positions, any net absence day sets the premium to
                        ' zero.
                        If mDiasAusentes > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If

                    ' This case sets 100 whatever the absences. A worker matching none of the
                    ' cases keeps the Total held before the call.
                    If mTRABAJADOR_.ClaveCompania.Trim = "005" And mTRABAJADOR_.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR_.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100

                    End If

                End If

                ' Runs for captured and computed values alike, and 40B is fully taxable.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same structure as p_40_PremioPuntualidad for concept 41, using the PremioAsistencia
    ''' parameters and the same SalarioMinimoDf × DNOM ceiling.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim lSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            Dim lSalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona


            With mTRABAJADOR

                'DIAS PAGADOS
                Dim lDiasPagados As Double = mCONCEPTOS.Item("DNOM").Total 'dias ordinarios + dias de relevo ( 1 er domingo )
                Dim lSumarioSueldoMinimo As Double = lSalarioMinimoDf * lDiasPagados

                With mCONCEPTOS.Item("41")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else .Total = 0
                        End If
                    Else

                        'A) DETERMINA EL MONTO PROPORCIONAL
                        '************************************************************************************'
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = lSalarioMinimoDf * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If

                        Else

                            ' For factors other than C the order differs from concept 40: a
                            ' positive Sc, divided by 15 per day, is tried before Sp, so Sc wins
                            ' when both are set.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = lSalarioMinimoDf * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If
                        End If
                        If .Total >= lSumarioSueldoMinimo Then .Total = lSumarioSueldoMinimo
                        '************************************************************************************'
                    End If
                    ' Concept 41 is fully taxable and is not added to PGR1 here.
                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

#End Region

End Class
