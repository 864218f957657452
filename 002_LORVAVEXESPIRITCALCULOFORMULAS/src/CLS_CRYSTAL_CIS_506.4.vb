' Computes one worker's earnings concepts for a payroll run and writes every result into the
' concept collection passed in, so the return value carries nothing. Each method reads a concept
' by its code and sets its Total, either from captured values (Cap1 to Cap3) or from a formula.
' The formulas use the daily wage, day counters such as DNOM, DVIG and DAUS, and the UMA or
' minimum-wage figures in gPARAMS02. Total is then split into Exento and Gravado, and most methods
' also add the taxable part to a running accumulator, PGR1 or PGR2, so each must run once per
' calculation after those accumulators are prepared. Concepts 30 and 31 also copy their exempt
' part into EX30 and EX31, and p_30_AGUINALDO_ limits it with the year's EX30 total from mANUALES.
' Any exception is shown in a message box, and the collection keeps whatever was written before
' the failure.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


#End Region

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

#Region "CONCEPTOS DE PERCEPCIONES "

    'p_27B_AYUDA_GASOLINA_()

    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS


                ' Total is not reset here, so when 27B is not captured it keeps its value on
                ' entry, and that value is still added to PGR1.
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                ' PGR1 is a running sum shared by several methods, so calling this twice in one
                ' calculation adds 27B twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27B").Total

                ' UMA
                .Item("27B").Exento = 0
                ' Gravado
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento


            End With


        Catch ex As Exception : MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try

    End Function


    'p_27D_AYUDA_TRANSPORTE_()

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim dpPeriodo As CLS_PERIODO
                dpPeriodo = mPERIODO


                ' ------------------------------------------------------------------- 
                '   Ayuda de Transporte
                ' -------------------------------------------------------------------

                With mCONCEPTOS

                    ' Total is reset first, so a 27D that is not captured adds 0 to PGR1 and ends
                    ' with zero Exento and Gravado.
                    .Item("27D").Total = 0

                    If .Item("27D").Capturado = True Then
                        .Item("27D").Total = .Item("27D").Cap1
                    End If


                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("27D").Total

                    ' UMA
                    .Item("27D").Exento = 0
                    ' Gravado
                    .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

                End With


            End With

        Catch ex As Exception : MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function

    'p_27E_UTILES_ESCOLARES_()

    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim dpPeriodo As CLS_PERIODO
                dpPeriodo = mPERIODO

                ' ------------------------------------------------------------------- 
                '   Compensacion para útiles escolares
                ' ------------------------------------------------------------------- 


                With mCONCEPTOS

                    ' Same reset, capture and accumulate steps as 27D; the whole amount is
                    ' taxable.
                    .Item("27E").Total = 0

                    If .Item("27E").Capturado = True Then
                        .Item("27E").Total = .Item("27E").Cap1
                    End If


                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("27E").Total


                    ' UMA
                    .Item("27E").Exento = 0
                    ' Gravado
                    .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

                End With


            End With

        Catch ex As Exception : MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function


    ' p_28_AYUDA_DEFUNCION_

    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim dpPeriodo As CLS_PERIODO
                dpPeriodo = mPERIODO


                ' ---------------------------------------------------------------
                '   Ayuda Por Defunción
                ' ---------------------------------------------------------------

                With mCONCEPTOS

                    ' Reset to 0 so a value from an earlier run cannot reach PGR1 when 28 is not
                    ' captured.
                    .Item("28").Total = 0

                    If .Item("28").Capturado = True Then
                        .Item("28").Total = .Item("28").Cap1
                    End If


                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total


                    ' UMA
                    .Item("28").Exento = 0
                    ' Gravado
                    .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

                End With


            End With

        Catch ex As Exception : MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ' p_29_BONO 

    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS

                Dim dpPeriodo As CLS_PERIODO
                dpPeriodo = mPERIODO


                ' -----------------------------------------------------------------
                '   Bono 
                ' -----------------------------------------------------------------

                With mCONCEPTOS

                    ' Concept 29 is also written and added to PGR1 by p_29_OTRAS_PERCEPCIONES_.
                    .Item("29").Total = 0

                    If .Item("29").Capturado = True Then
                        .Item("29").Total = .Item("29").Cap1
                    End If


                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total

                    ' UMA
                    .Item("29").Exento = 0
                    ' Gravado
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

                End With


            End With

        Catch ex As Exception : MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function

    ' p_29B_BONO_PRODUCTIVIDAD

    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim dpPeriodo As CLS_PERIODO
                dpPeriodo = mPERIODO

                With mCONCEPTOS

                    ' Same pattern as 27D: a captured Cap1 or nothing, then fully taxable and
                    ' added to PGR1.
                    .Item("29B").Total = 0

                    If .Item("29B").Capturado = True Then
                        .Item("29B").Total = .Item("29B").Cap1
                    End If


                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("29B").Total

                    ' UMA
                    .Item("29B").Exento = 0
                    ' Gravado
                    .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento


                End With


            End With


        Catch ex As Exception : MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function


    'p_OTRAS_PERCEPCIONES

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                With mCONCEPTOS


                    ' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado.
                    ' If all three are 0, Total keeps its value on entry.
                    If .Item("29").Cap1 <> 0 Then
                        .Item("29").Total = .Item("29").Cap1
                    ElseIf .Item("29").Cap2 <> 0 Then
                        .Item("29").Total = .Item("29").Cap2
                    ElseIf .Item("29").Cap3 <> 0 Then
                        .Item("29").Total = .Item("29").Cap3
                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total

                    ' UMA
                    .Item("29").Exento = 0
                    ' Gravado
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

                End With

            End With

        Catch ex As Exception : MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function


    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            ' When captured, Cap1 is a number of days and Cap2 a ready amount. For example, Cap1 =
            ' 15 with SueldoDiario 400 gives 6000, and Cap1 = 0 with Cap2 = 5000 gives 5000.
            If mCONCEPTOS("30").Capturado = True Then

                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If


            Else
                ' Without capture, Cap1 still supplies the day count, so an empty Cap1 gives a
                ' Total of 0.
                mCONCEPTOS("30").Total = (mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario)
            End If

            ' Yearly exempt ceiling: 30 daily UMA when Exento_UMA is set, otherwise 30 daily
            ' minimum wages. Despite its name, vDias holds money, not days.
            Dim vDias As Double = IIf(mCONCEPTOS("30").Exento_UMA = True, (gPARAMS02.UMA_Diario * 30), (gPARAMS02.SalarioMinimoDf * 30))

            ' Comparing the string forms treats amounts that print the same as equal, so a used-up
            ' ceiling becomes exactly 0 instead of a tiny floating-point remainder.
            If CStr(vDias) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                vDias = 0

            Else
                ' Removes the part of the ceiling already used by earlier exempt payments this
                ' year, as held in EX30's annual total.
                vDias -= mANUALES("EX30").AcumuladoAnual
            End If

            ' A negative remainder means the ceiling is exhausted, so all of this payment becomes
            ' taxable.
            vDias = IIf(vDias <= 0, 0, vDias)

            ' For example, with UMA_Diario 100 the ceiling is 3000; with 1000 already used, 2000
            ' remains. A Total of 2500 gives EX30 = Exento = 2000, Gravado = 500, and adds 500 to
            ' PGR2.
            If mCONCEPTOS("30").Total > vDias Then
                mCONCEPTOS("EX30").Total = vDias
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = vDias
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' The payment fits under the remaining ceiling, so it is fully exempt and the
                ' addition to PGR2 is 0.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If


        Catch ex As Exception : MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim dPeriodo = mPERIODO
                Dim dxTrabajador = mTRABAJADOR

                Dim numanios As Integer
                Dim adicional As Integer
                Dim numdias As Integer
                Dim dAguinaldo As Double

                ' The ceiling here is a flat 30 UMA or minimum-wage days for each call. Unlike
                ' p_30_AGUINALDO_, the year's EX30 total is not subtracted and PGR2 is not
                ' changed.
                Dim dUMA As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim dTopeExento As Double = dUMA * 30
                ' Days in the month where the period starts; used only to detect 31-day months for
                ' the extra day below.
                Dim numdiasmes = Date.DaysInMonth(Year(dPeriodo.FechaInicial), Month(dPeriodo.FechaInicial))


                If .Item("30").Capturado = True Then

                    ' When captured, Cap1 is the amount itself, not a day count as in
                    ' p_30_AGUINALDO_.
                    .Item("30").Total = .Item("30").Cap1

                    ' A Total equal to the ceiling takes the Else branch, which gives the same
                    ' result: all exempt, zero taxable.
                    If dTopeExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = dTopeExento
                        .Item("30").Gravado = .Item("30").Total - dTopeExento
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                    ' Leaves early so the computed path below cannot overwrite the captured
                    ' amount.
                    Return Nothing

                Else
                    adicional = 0

                    ' Adds one paid day in the last period of a 31-day month. All of these must
                    ' hold: the period category starts with "Q", the worker type starts with "C",
                    ' and PagoConfianza is set. VB's And evaluates every operand, so every field
                    ' is read even after an earlier test fails.
                    If numdiasmes = 31 And Mid(dPeriodo.Categoria, 1, 1) = "Q" And dPeriodo.IsMesFin = True _
                        And Mid(dxTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then adicional = 1

                    ' Completed years of service; the +1 makes the first year 1.
                    numanios = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    Dim ConceptosInfo() As DataRow

                    ' Looks up the aguinaldo days for the worker type and seniority year. Single
                    ' quotes are doubled so the type stays inside the filter's string literal.
                    ConceptosInfo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & numanios & "'")

                    ' If no row matches, numdias and dAguinaldo stay 0, so Total, Exento and EX30
                    ' all come out 0.
                    If ConceptosInfo.Length > 0 Then
                        numdias = ConceptosInfo(0)("dias_aguinaldo")
                        dAguinaldo = numdias / 365
                    End If

                    ' Cap1 is overwritten with the daily factor (days/365), so after this call it
                    ' no longer holds a captured value.
                    .Item("30").Cap1 = dAguinaldo
                    ' For example, 15 aguinaldo days give 15/365 ≈ 0.041096. With DNOM 15, DPEND 0
                    ' and the extra day this is 16 days, and SueldoDiario 500 gives ≈ 328.77.
                    .Item("30").Total = dAguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + adicional) * dxTrabajador.SueldoDiario

                    If dTopeExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = dTopeExento
                        .Item("30").Gravado = .Item("30").Total - dTopeExento
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                End If

            End With

        Catch ex As Exception : MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function

    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim dxTrabajador As CLS_TRABAJADORc
                Dim dpPeriodo As CLS_PERIODO

                dxTrabajador = mTRABAJADOR
                dpPeriodo = mPERIODO

                ' When not captured, Total is not recalculated and keeps its value on entry.
                If .Item("31").Capturado = True Then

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

                ' The exempt limit is 15 UMA or 15 minimum-wage days per call; no annual total is
                ' consulted.
                Dim dExento As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' For example, with UMA_Diario 100 the limit is 1500. A Total of 2000 gives EX31 =
                ' Exento = 1500, Gravado = 500, and adds 500 to PGR2.
                If .Item("31").Total > dExento Then
                    .Item("EX31").Total = dExento
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = dExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With

        Catch ex As Exception : MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function


    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' As with 27B, Total is not reset, so when 31A is not captured its value on entry
                ' is taxed and added to PGR1.
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If


                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total

                ' UMA
                .Item("31A").Exento = 0
                ' Gravado
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With


        Catch ex As Exception : MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try

    End Function

    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Captured values take Cap1 first, then Cap2, else 0; Cap3 is ignored. When not
                ' captured, Total keeps its value on entry.
                If mCONCEPTOS("32B").Capturado = True Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If

                ' 32B goes into PGR2, not PGR1, and adds its whole Total because none of it is
                ' exempt.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total

                ' UMA
                mCONCEPTOS("32B").Exento = 0
                ' Gravado
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With

        Catch ex As Exception : MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function

    'p_40_PremioPuntualidad
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mxCONCEPTO As CLS_CONCEPTO

            With mTRABAJADOR

                ' CALCULO: Premio de Puntualidad

                Dim UMA_PP As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim UMA_ASIST As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                '---Dias Nomina-------- 
                Dim DiaLab As Double = mCONCEPTOS("DNOM").Total
                ' The cap is one UMA, or one minimum wage when AplicaUma is not "SI", for each
                ' payroll day in DNOM. For example, 100 × 15 days = 1500.
                Dim TopePP_PA As Double = UMA_PP * DiaLab

                mxCONCEPTO = mCONCEPTOS("40")

                With mxCONCEPTO

                    ' Captured amounts take the first non-zero Cap and are not limited by
                    ' TopePP_PA; only the computed path is capped.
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

                        '--Confianza-------------------------------------------------------------------------------------------
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' Cp is a rate on UMA per day actually worked (DVIG minus DAUS), while
                            ' Cc is a fixed amount that ignores absences. For example, UMA 100, Cp
                            ' 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 × 13 = 130.
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = UMA_PP * gPARAMS02.PremioPuntualidadCp * ((mCONCEPTOS("DVIG").Total) - (mCONCEPTOS("DAUS").Total))
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If

                        Else

                            '--Sindicalizado--------------------------------------------------------------------------------------
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                ' Sp works like Cp. Sc is prorated from a 15-day base: Sc 300 with
                                ' DVIG 15 and DAUS 3 gives 240. If no parameter is positive, Total
                                ' keeps its value on entry.
                                .Total = UMA_PP * gPARAMS02.PremioPuntualidadSp * ((mCONCEPTOS("DVIG").Total) - (mCONCEPTOS("DAUS").Total))
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * ((mCONCEPTOS("DVIG").Total) - (mCONCEPTOS("DAUS").Total))
                            End If
                        End If

                        '---Diferencia de tope----
                        If .Total >= TopePP_PA Then .Total = TopePP_PA
                        '-------------------------

                    End If

                End With

                ' The whole premium is taxable, and this method does not add it to PGR1.
                mxCONCEPTO.Exento = 0
                mxCONCEPTO.Gravado = mxCONCEPTO.Total - mxCONCEPTO.Exento

            End With


        Catch ex As Exception : System.Windows.Forms.MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function


    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                With mTRABAJADOR

                    If mCONCEPTOS("40B").Capturado Then
                        mCONCEPTOS("40B").Total = mCONCEPTOS("40B").Cap1
                    Else

                        Dim Dias_Des As Double
                        ' Absence days beyond DIAST, clamped at 0; any such day cancels the
                        ' company 001 premiums set below.
                        Dias_Des = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIAST").Total

                        Dias_Des = IIf(Dias_Des < 0, 0, Dias_Des)

                        ' The amount depends on the company and the first characters of the
                        ' position code. These checks run in order and later ones override earlier
                        ' ones, so reordering them changes results.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS("40B").Total = 300

                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS("40B").Total = 200

                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS("40B").Total = 200

                        End If

                        ' For example, company 001 with a position starting "187" first gets 200;
                        ' with DAUS 2 and DIAST 1 the excess day sets it back to 0.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or
                                                            Mid(.ClavePuesto.Trim, 1, 2) = "32" Or
                                                            Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If Dias_Des > 0 Then
                                mCONCEPTOS("40B").Total = 0
                            End If
                        End If

                        ' The company 005, branch 012 premium has no absence check. A worker that
                        ' matches no rule keeps its Total on entry.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS("40B").Total = 100

                        End If

                    End If
                End With

                ' Gravado
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("40B").Total

                ' Fully taxable; it has already been added to PGR1 above, whether captured or
                ' computed.
                mCONCEPTOS("40B").Exento = 0
                mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento

            End With


        Catch ex As Exception : MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try

    End Function


    'p_41_PremioAsistencia

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mxCONCEPTO As CLS_CONCEPTO

            With mTRABAJADOR

                ' CALCULO: Premio de Asistencia

                Dim UMA_PP As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim UMA_ASIST As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                '---Dias Nomina-------- 
                Dim DiaLab As Double = mCONCEPTOS("DNOM").Total
                ' The cap is DNOM days of UMA or minimum wage, chosen by concept 41's AplicaUma,
                ' as in p_40_PremioPuntualidad.
                Dim TopePP_PA As Double = UMA_PP * DiaLab

                mxCONCEPTO = mCONCEPTOS("41")

                With mxCONCEPTO

                    ' Captured values use the first non-zero of Cap1 to Cap3 and skip the cap.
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

                        '--Confianza-------------------------------------------------------------------------------------------
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                ' Confianza workers (CategoriaFactor "C") use the UMA rate Cp per
                                ' day worked, otherwise the fixed Cc amount.
                                .Total = UMA_PP * gPARAMS02.PremioAsistenciaCp * ((mCONCEPTOS("DVIG").Total) - (mCONCEPTOS("DAUS").Total))
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc

                            End If

                        Else

                            '--Sindicalizado--------------------------------------------------------------------------------------
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                ' For the other workers the order is the reverse of
                                ' p_40_PremioPuntualidad: the 15-day-prorated Sc is tried before
                                ' the UMA rate Sp.
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * ((mCONCEPTOS("DVIG").Total) - (mCONCEPTOS("DAUS").Total))

                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = UMA_PP * gPARAMS02.PremioAsistenciaSp * ((mCONCEPTOS("DVIG").Total) - (mCONCEPTOS("DAUS").Total))

                            End If

                        End If

                        '---Diferencia de tope----
                        If .Total >= TopePP_PA Then .Total = TopePP_PA
                        '-------------------------
                    End If

                End With

                ' Fully taxable, and as in p_40_PremioPuntualidad it is not added to PGR1 here.
                mxCONCEPTO.Exento = 0

                mxCONCEPTO.Gravado = mxCONCEPTO.Total - mxCONCEPTO.Exento

            End With


        Catch ex As Exception : System.Windows.Forms.MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

#End Region

End Class
